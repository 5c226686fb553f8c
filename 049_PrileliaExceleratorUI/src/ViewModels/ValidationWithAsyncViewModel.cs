/*
 * Supplies WPF validation types and a view-model base that runs asynchronous work behind an
 * overlay. RequiredFieldValidationRule fails a value that is null or whose string form is empty.
 * ValidationWithAsyncViewModel creates its status-bar and overlay view models on first use, and
 * RunMonitoredAsyncBeforeWindow wraps the caller's task in a cancellable command whose body shows
 * the overlay, runs the task with the command's token and hides the overlay again. Once the
 * command finishes, the method rethrows a faulted execution's exception, closes the window if
 * cancelled and asked to, and returns whether the work ran without cancellation.
 */
using System;
using System.Data.Common;
using System.Linq;
using System.Threading.Tasks;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Wpf;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Excelerator.UI.ViewModels
{
    public class MandatoryFieldValidationResult : System.Windows.Controls.ValidationResult
    {
        public MandatoryFieldValidationResult(bool isValid, object errorContent)
            : base(isValid, errorContent)
        {

        }
    }    
    
    internal class RequiredFieldValidationRule : System.Windows.Controls.ValidationRule
    {
        public RequiredFieldValidationRule() : base()
        {
        }

        public override System.Windows.Controls.ValidationResult Validate(object value,
                              System.Globalization.CultureInfo cultureInfo)
        {
            // Any non-null value whose ToString is non-empty passes, so " " or the number 0 ("0")
            // is valid; only null and "" fail.
            if (value != null && value.ToString().Length > 0)
            {
                return new System.Windows.Controls.ValidationResult(true,null);
            }
            else
            {
                return new System.Windows.Controls.ValidationResult(false, "Required Field Validation");
            }
        }
    }

    public class ValidationWithAsyncViewModel : ValidationViewModel
    {

        private AsyncStatusViewModel _asyncStatusBarViewModel;
        /// <summary>
        /// Created on first read and returned as the same instance on every later read; there is no
        /// setter to replace it.
        /// </summary>
        public AsyncStatusViewModel AsyncStatusBarViewModel
        {
            get
            {
                if (_asyncStatusBarViewModel == null)
                {
                    _asyncStatusBarViewModel = new AsyncStatusViewModel();
                }
                return _asyncStatusBarViewModel;
            }
        }

        /// <summary>
        /// True while monitored work runs behind the overlay.
        /// </summary>
        public bool IsLoading => AsyncAdornerStatusViewModel.ShowAdorner;

        private AsyncAdornerStatusViewModel _asyncAdornerStatusViewModel;
        public AsyncAdornerStatusViewModel AsyncAdornerStatusViewModel
        {
            get
            {
                if (_asyncAdornerStatusViewModel == null)
                {
                    _asyncAdornerStatusViewModel = new AsyncAdornerStatusViewModel();
                }
                return _asyncAdornerStatusViewModel;
            }
        }

        protected Task RunMonitoredAsyncBeforeWindow(Func<TaskServiceArgs, Task> taskToRun, TaskServiceArgs serviceArgs)
        {
            // Passes true for closeWindowOnCancel and returns the Task<bool> as a plain Task, so
            // callers of this overload cannot see whether the work was cancelled.
            return RunMonitoredAsyncBeforeWindow(taskToRun, serviceArgs, true);
        }

        protected async Task<bool> RunMonitoredAsyncBeforeWindow(Func<TaskServiceArgs, Task> taskToRun, TaskServiceArgs serviceArgs, bool closeWindowOnCancel)
        {
            // Captured by both the close command and the cancellation handler, so either path
            // makes the method return false.
            var isCancelled = false;
            var cancelCommand = new CancelCommand();

            AsyncAdornerStatusViewModel.AsyncCommand = new AsyncCommand(cancelCommand.Wrap(async (o, token) =>
            {
                serviceArgs.WasCancelled = false;
                // Closing the overlay only sets isCancelled and leaves the token untouched, so the
                // task keeps running; the method still returns false once it ends.
                AsyncAdornerStatusViewModel.CloseCommand = new RelayCommand(_ => isCancelled = true);
                AsyncAdornerStatusViewModel.CancelCommand = cancelCommand;
                AsyncAdornerStatusViewModel.ShowAdorner = true;
                
            
                try
                {
                    // The token is stored before the task starts so the task can observe a cancel
                    // request from cancelCommand.
                    serviceArgs.Token = token;

                    await taskToRun.Invoke(serviceArgs).ConfigureAwait(false);

                    AsyncAdornerStatusViewModel.ShowAdorner = false;
                }
                catch (OperationCanceledException)
                {
                    AsyncAdornerStatusViewModel.ShowCancelledText = true;
                    // Keeps the cancelled text on the overlay for about one second before the
                    // overlay is hidden.
                    await Task.Delay(TimeSpan.FromSeconds(1));
                    AsyncAdornerStatusViewModel.ShowCancelledText = false;

                    AsyncAdornerStatusViewModel.ShowAdorner = false;

                    isCancelled = true;
                    serviceArgs.WasCancelled = true;
                }

                catch (Exception)
                {
                    AsyncAdornerStatusViewModel.ShowAdorner = false;
                    throw;
                }
            }));

            // ConfigureAwait(true) resumes on the calling context, so the fault check and
            // CloseWindow below run there.
            await AsyncAdornerStatusViewModel.AsyncCommand.ExecuteAsync(null).ConfigureAwait(true);

            // A failure from the task is hidden in the overlay handler and then surfaced here by
            // rethrowing the execution's exception.
            if (AsyncAdornerStatusViewModel.AsyncCommand != null && AsyncAdornerStatusViewModel.AsyncCommand.Execution.IsFaulted)
            {
                throw AsyncAdornerStatusViewModel.AsyncCommand.Execution.Exception;
            }

            if (isCancelled && closeWindowOnCancel)    // Close down the WPF bit In case we are progressing from the export options dialog.
            {
                CloseWindow();
            }
            // Example: the task completes with nothing cancelled, so isCancelled stays false and
            // the method returns true.
            return !isCancelled;

        }
    }
}
