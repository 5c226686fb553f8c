/*
 * Wraps an asynchronous delegate as a command. ExecuteAsync starts the delegate, keeps the
 * resulting task in a NotifyTask exposed as Execution, and awaits its TaskCompleted, which ends
 * without throwing. CanExecute stays false while Execution is unfinished. CanExecuteChanged is
 * raised when a run starts and again when it ends, so bound controls disable and re-enable around
 * each run.
 */
using System;
using System.ComponentModel;
using System.Threading.Tasks;

namespace Prilelia.Wpf.Async
{
    /// <summary>
    /// Command that runs asynchronous work. While a run is in progress the command cannot run
    /// again; a failure is kept in Execution and handed to the exception handler, not thrown.
    /// </summary>
    public class AsyncCommand : IAsyncCommand, INotifyPropertyChanged
    {
        private readonly Func<object, Task> _execute;
        private readonly Func<object, bool> _canExecute;
        private readonly Action<Exception> _onException;
        private NotifyTask _execution;

        public AsyncCommand(Func<object, Task> execute, Func<object, bool> canExecute = null, Action<Exception> onException = null)
        {
            _execute = execute ?? throw new ArgumentNullException(nameof(execute));
            _canExecute = canExecute;
            _onException = onException;
        }

        public AsyncCommand(Func<object, Task> execute, Action<Exception> onException)
            : this(execute, null, onException)
        {
        }

        /// <summary>
        /// The parameterless delegates are adapted to the object-taking form, which ignores the
        /// command parameter. A null canExecute stays null, so CanExecute then checks only the run
        /// state.
        /// </summary>
        public AsyncCommand(Func<Task> execute, Func<bool> canExecute = null, Action<Exception> onException = null)
            : this(WithoutParameter(execute), canExecute == null ? (Func<object, bool>)null : _ => canExecute(), onException)
        {
        }

        public AsyncCommand(Func<Task> execute, Action<Exception> onException)
            : this(WithoutParameter(execute), null, onException)
        {
        }

        private static Func<object, Task> WithoutParameter(Func<Task> execute)
        {
            if (execute == null) throw new ArgumentNullException(nameof(execute));
            return _ => execute();
        }

        public event EventHandler CanExecuteChanged;
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// The current or last run; null before the first.
        /// </summary>
        public NotifyTask Execution
        {
            get => _execution;
            private set
            {
                _execution = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(Execution)));
            }
        }

        public bool CanExecute(object parameter)
        {
            // Example: while a run is still pending, Execution.IsCompleted is false, so this
            // returns false without calling _canExecute.
            return (Execution == null || Execution.IsCompleted) && (_canExecute == null || _canExecute(parameter));
        }

        public async Task ExecuteAsync(object parameter)
        {
            // If the delegate throws synchronously, the exception leaves here before Execution
            // changes. If it returns a null task, NotifyTask.Create throws ArgumentNullException.
            Execution = NotifyTask.Create(_execute(parameter));
            RaiseCanExecuteChanged();
            await Execution.TaskCompleted;
            RaiseCanExecuteChanged();
            // The handler runs after the second CanExecuteChanged, and only for a fault; a
            // cancelled run is not passed to it.
            if (Execution.IsFaulted && _onException != null)
            {
                _onException(Execution.InnerException);
            }
        }

        /// <summary>
        /// ICommand.Execute returns nothing, so this async void method starts ExecuteAsync and
        /// awaits it, keeping the same order of steps.
        /// </summary>
        public async void Execute(object parameter)
        {
            await ExecuteAsync(parameter);
        }

        public void RaiseCanExecuteChanged()
        {
            CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }
    }
}
