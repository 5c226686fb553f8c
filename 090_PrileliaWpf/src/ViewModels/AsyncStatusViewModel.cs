using System.Windows.Input;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.Models;

namespace Prilelia.Wpf.ViewModels
{
    /// <summary>
    /// State of a running asynchronous command for the status display: its text, its progress
    /// message and the commands to cancel it or close the display.
    /// </summary>
    public class AsyncStatusViewModel : BaseViewModel
    {
        private string _commandLoadingText;
        private string _progressText;
        private AsyncCommand _asyncCommand;
        private ICommand _cancelCommand;
        private ICommand _closeCommand;

        public string CommandLoadingText
        {
            get => _commandLoadingText;
            set => SetPropertyValue(value, ref _commandLoadingText);
        }

        public string ProgressText
        {
            get => _progressText;
            set => SetPropertyValue(value, ref _progressText);
        }

        public AsyncCommand AsyncCommand
        {
            get => _asyncCommand;
            set => SetPropertyValue(value, ref _asyncCommand);
        }

        public ICommand CancelCommand
        {
            get => _cancelCommand;
            set => SetPropertyValue(value, ref _cancelCommand);
        }

        public ICommand CloseCommand
        {
            get => _closeCommand;
            set => SetPropertyValue(value, ref _closeCommand);
        }
    }

    /// <summary>
    /// Status shown as an overlay over the form while the command runs.
    /// </summary>
    public class AsyncAdornerStatusViewModel : AsyncStatusViewModel
    {
        private bool _showAdorner;
        private bool _showCancelledText;

        public bool ShowAdorner
        {
            get => _showAdorner;
            set => SetPropertyValue(value, ref _showAdorner);
        }

        public bool ShowCancelledText
        {
            get => _showCancelledText;
            set => SetPropertyValue(value, ref _showCancelledText);
        }

        /// <summary>
        /// Called by a command as it starts: the overlay shows that command's run, cancelled
        /// through cancelCommand.
        /// </summary>
        public void SetupBeforeCommandRun(ICommand command, CancelCommand cancelCommand)
        {
            AsyncCommand = command as AsyncCommand;
            CancelCommand = cancelCommand;
            ProgressText = null;
            ShowCancelledText = false;
            ShowAdorner = true;
        }
    }
}
