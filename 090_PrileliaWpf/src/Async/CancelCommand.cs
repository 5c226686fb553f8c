using System;
using System.Threading;
using System.Threading.Tasks;

namespace Prilelia.Wpf.Async
{
    /// <summary>
    /// Cancels the work of the command it wraps: each run gets a fresh token, and executing this
    /// command cancels the token of the run in progress.
    /// </summary>
    public class CancelCommand : IPrileliaCommand
    {
        private CancellationTokenSource _cts = new CancellationTokenSource();
        private bool _commandExecuting;

        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter)
        {
            return _commandExecuting && !_cts.IsCancellationRequested;
        }

        public void Execute(object parameter)
        {
            _cts.Cancel();
            RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Gives the work the token of its own run.
        /// </summary>
        public Func<object, Task> Wrap(Func<object, CancellationToken, Task> execute)
        {
            if (execute == null) throw new ArgumentNullException(nameof(execute));
            return async parameter =>
            {
                _cts = new CancellationTokenSource();
                _commandExecuting = true;
                RaiseCanExecuteChanged();
                try
                {
                    await execute(parameter, _cts.Token);
                }
                finally
                {
                    _commandExecuting = false;
                    RaiseCanExecuteChanged();
                }
            };
        }

        public void RaiseCanExecuteChanged()
        {
            CanExecuteChanged?.Invoke(this, EventArgs.Empty);
        }
    }
}
