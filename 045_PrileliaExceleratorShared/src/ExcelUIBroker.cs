using System;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.UI;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Excelerator.UI.Views;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// The add-in's dialogs for the modules' UI events (see ExceleratorUI), with what depends on
    /// Excel and its panes: validation results show where the user's settings say, none at all
    /// in non-interactive mode, and clearing them closes the panes. In non-interactive mode no
    /// dialog shows and every confirmation is answered yes.
    /// </summary>
    public class ExcelUIBroker : ExceleratorUI
    {
        private readonly Func<string> _excelVersion;
        private readonly IPaneProvider _paneProvider;
        private readonly IExConfiguration _exConfiguration;
        private bool _nonInteractive;

        public ExcelUIBroker(Func<string> excelVersion, IPaneProvider paneProvider, IExConfiguration exConfiguration, IProductState productState)
            : base(productState)
        {
            _excelVersion = excelVersion ?? throw new ArgumentNullException(nameof(excelVersion));
            _paneProvider = paneProvider ?? throw new ArgumentNullException(nameof(paneProvider));
            _exConfiguration = exConfiguration ?? throw new ArgumentNullException(nameof(exConfiguration));
        }

        protected override void InternalHandle(IClientUIEvent @event)
        {
            switch (@event)
            {
                case NonInteractiveModeEvent nonInteractive:
                    _nonInteractive = nonInteractive.NonInteractive;
                    break;
                case DisplayConfirmationEvent confirmation when _nonInteractive:
                    confirmation.Result = true;
                    confirmation.OptionResult = confirmation.MessageBoxButtons.HasFlag(ConfirmationOptions.Yes) ? ConfirmationOptions.Yes : ConfirmationOptions.OK;
                    break;
                case ValidationResultsClearEvent _:
                    _paneProvider.HidePanes();
                    break;
                case ValidationResultsAlertEvent results:
                    if (!_nonInteractive && _exConfiguration.GetExceleratorSettings().DisplayValidation != DisplayOptions.DoNotDisplay)
                    {
                        ShowValidationResults(results);
                    }
                    results.onCloseAction?.Invoke();
                    break;
                default:
                    if (!_nonInteractive)
                    {
                        base.InternalHandle(@event);
                    }
                    break;
            }
        }

        /// <summary>
        /// The first error is selected on the sheet when the results close.
        /// </summary>
        private void ShowValidationResults(ValidationResultsAlertEvent results)
        {
            var form = new ValidationResultsOnly();
            SetCurrentOwnerHwnd(form);
            form.ShowDialog(new RangeValidationResultsViewModel(results.validationResults));
            if (results.validationResults.Count > 0)
            {
                results.selectLine?.Invoke(results.validationResults[0]);
            }
        }
    }
}
