using System;
using Prilelia.Wpf.Async;

namespace Prilelia.Wpf
{
    /// <summary>
    /// Command that runs a delegate. It does not requery on its own: whoever changes what
    /// canExecute reads calls RaiseCanExecuteChanged.
    /// </summary>
    public class RelayCommand : IPrileliaCommand
    {
        private readonly Action<object> _execute;
        private readonly Predicate<object> _canExecute;

        /// <summary>
        /// A null canExecute means the command can always run.
        /// </summary>
        public RelayCommand(Action<object> execute, Predicate<object> canExecute = null)
        {
            _execute = execute ?? throw new ArgumentNullException(nameof(execute));
            _canExecute = canExecute;
        }

        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter)
        {
            return _canExecute == null || _canExecute(parameter);
        }

        public void Execute(object parameter)
        {
            _execute(parameter);
        }

        public void RaiseCanExecuteChanged()
        {
            CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }
    }
}
