/*
 * Each Handle call passes the event to a modal dialog helper, waits for the user, and then sets
 * the event's result fields, so the publisher can read the answer right after publishing.
 * InternalHandle picks the dialog by the event's concrete type. ShowMessage, DisplayConfirmation
 * and DisplayWarning build view models for the shared PrileliaDialog, while other cases open their
 * own forms. Before it is shown, every window goes through SetCurrentOwnerHwnd, which reads the
 * owner handle from the product state held since construction.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Interop;
using Autofac.Events;
using Microsoft.VisualBasic.CompilerServices;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Events;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.UI.Forms;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Excelerator.UI.Views;
using Prilelia.Wpf;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.Models;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Excelerator.UI
{
    /// <summary>
    /// Shows the dialogs that a module's client UI events ask for, and writes the user's answer
    /// back to the event before Publish returns. Modules derive from it for their own events and
    /// hand the others on to this InternalHandle. The windows are children of the Excel window,
    /// whose handle the add-in keeps in the product state as "OwnerHwnd".
    /// </summary>
    public class ExceleratorUI : IHandleEvent<IClientUIEvent>, IHandleEvent<ValidationWarningEvent>
    {
        public ExceleratorUI(IProductState productState)
        {
            ProductState = productState;
        }

        protected IProductState ProductState { get; }

        public void Handle(IClientUIEvent @event)
        {
            // The call goes through the virtual InternalHandle, so a derived handler can deal with
            // its own event types first and pass the rest to the base implementation.
            InternalHandle(@event);
        }

        /// <summary>
        /// A warning raised while the server validates in-process: the user's answer decides
        /// there whether the warning is ignored.
        /// </summary>
        public void Handle(ValidationWarningEvent @event)
        {
            // This goes straight to DisplayWarning without passing through InternalHandle, so an
            // override of InternalHandle never sees it, but an override of DisplayWarning does.
            DisplayWarning(@event.WarningArgs);
        }

        /// <summary>
        /// Events of other types are left as they are.
        /// </summary>
        protected virtual void InternalHandle(IClientUIEvent @event)
        {
            // The first case whose type matches wins. An event type derived from a type listed
            // earlier would be handled by that earlier case.
            switch (@event)
            {
                case DisplayConfirmationEvent confirmation:
                    DisplayConfirmation(confirmation);
                    break;
                case InformationEvent information:
                    ShowMessage("Information", information.Message, information.SecondMessage, MessageBoxWindowIcons.Information, information.HelpPage);
                    break;
                case AlertEvent alert:
                    ShowMessage("Alert", alert.Message, null, MessageBoxWindowIcons.Warning, alert.HelpPage);
                    break;
                case BusinessErrorEvent error:
                    ShowMessage("Error", error.Message, null, MessageBoxWindowIcons.Stop, error.HelpPage);
                    break;
                case BusinessErrorDTOEvent errorDto:
                    ShowMessage("Error", errorDto.ErrorMessageDto.Description, null, MessageBoxWindowIcons.Stop, errorDto.HelpPage);
                    break;
                case BusinessMixedErrorEvent mixedError:
                    // The message is fixed. The details list the Description of each error in the
                    // business DTO, one per line.
                    ShowMessage("Error", "Some of the data could not be processed.",
                        string.Join(Environment.NewLine, mixedError.MainBusinessDto.ErrorList.Select(x => x.Description)), MessageBoxWindowIcons.Stop, mixedError.HelpPage);
                    break;
                case AppExceptionEvent appException:
                    // When ExtraMessage is null, the dialog shows the generic unexpected-error
                    // text.
                    var exceptionDialog = new ExceptionDialog(new ExceptionDialogViewModel(appException.Exception, appException.ExtraMessage ?? "An unexpected error has occurred"));
                    // The owner is set before ShowDialog, so the window opens as a child of the
                    // Excel window.
                    SetCurrentOwnerHwnd(exceptionDialog);
                    exceptionDialog.ShowDialog();
                    break;
                case BusinessWarningUIEvent warning:
                    DisplayWarning(warning.WarningArgs);
                    break;
                case RangeValidationResultsEvent rangeResults:
                    var resultsForm = new ValidationResultsOnly();
                    SetCurrentOwnerHwnd(resultsForm);
                    resultsForm.ShowDialog(new RangeValidationResultsViewModel(rangeResults.validationResults) { HelpPage = rangeResults.HelpPage });
                    break;
                case ShowOptionEntryEvent optionEntry:
                    var optionsForm = new OptionsEntryForm(optionEntry.OptionConfigurationService, optionEntry.Title, optionEntry.HelpPage);
                    SetCurrentOwnerHwnd(optionsForm);
                    // Result is true only for OK. Cancel or closing the form gives false.
                    optionEntry.Result = optionsForm.ShowDialog() == MessageBoxWindowResult.OK;
                    break;
                case ResizeDetailRangeEvent resize:
                    var resizeViewModel = new ResizeRangesViewModel { HelpPage = resize.HelpPage };
                    var resizeForm = new ResizeRangesForm();
                    SetCurrentOwnerHwnd(resizeForm);
                    resize.Result = resizeForm.ShowDialog(resizeViewModel) == MessageBoxWindowResult.OK;
                    // The chosen values are copied only on OK. Otherwise IgnoreAllFormatting and
                    // TextResize keep whatever the event already held.
                    if (resize.Result)
                    {
                        resize.IgnoreAllFormatting = resizeViewModel.IgnoreAllFormatting;
                        // Conversions.ToInteger accepts whatever TextResize holds (number or
                        // numeric text) and throws if it cannot be converted.
                        resize.TextResize = Conversions.ToInteger(resizeViewModel.TextResize);
                    }
                    break;
            }
        }

        /// <summary>
        /// The buttons and icons are the confirmation's own (the enums share their values). Result
        /// is true for OK or Yes; OptionResult is the button chosen.
        /// </summary>
        private void DisplayConfirmation(DisplayConfirmationEvent confirmation)
        {
            var viewModel = new MessageBoxViewModel("Confirmation", confirmation.Message)
            {
                Header = confirmation.ConfirmationTitle,
                HeaderIcon = (MessageBoxWindowIcons)(int)confirmation.MessageIcon,
                Buttons = (MessageBoxWindowButtons)(int)confirmation.MessageBoxButtons,
                HelpPage = confirmation.HelpPage
            };
            var dialog = new PrileliaDialog(viewModel);
            SetCurrentOwnerHwnd(dialog);
            var result = dialog.ShowDialog();
            // A dialog closed without a button (None) counts as Cancel. Any other result is parsed
            // by name, so Yes becomes ConfirmationOptions.Yes. Every result name the dialog can
            // return must exist in ConfirmationOptions, or Enum.Parse throws.
            confirmation.OptionResult = (ConfirmationOptions)Enum.Parse(typeof(ConfirmationOptions), result == MessageBoxWindowResult.None ? "Cancel" : result.ToString());
            // No, Cancel and a closed dialog all give false.
            confirmation.Result = result == MessageBoxWindowResult.OK || result == MessageBoxWindowResult.Yes;
        }

        /// <summary>
        /// Continue keeps the warning's chosen option and marks it handled; the check boxes
        /// ignore it for its type or ignore all warnings.
        /// </summary>
        protected virtual void DisplayWarning(WarningEventArgs args)
        {
            var warning = args.WarningData;
            // A null OptionList becomes an empty list. Each option is labelled with its
            // OverrideText, or with its Id when that text is blank.
            var viewModel = new WarningHandlingViewModel
            {
                Caption = "Warning",
                Header = warning.Description,
                OptionList = new ObservableCollection<WarningOptionViewModel>((warning.OptionList ?? new System.Collections.Generic.List<WarningOption>())
                    .Select(x => new WarningOptionViewModel(string.IsNullOrWhiteSpace(x.OverrideText) ? x.Id : x.OverrideText))),
                SelectedIndex = warning.DefaultOption,
                ShowGlobalIgnore = warning.AllowGlobalIgnore,
                IsApplyToAllThisTypeVisible = warning.AllowApplyToAll
            };
            var dialog = new PrileliaDialog(viewModel);
            SetCurrentOwnerHwnd(dialog);
            // HasBeenHandled is set on the next line whether the user continued or cancelled.
            args.ContinueSelected = dialog.ShowDialog() == MessageBoxWindowResult.OK;
            warning.HasBeenHandled = true;
            if (args.ContinueSelected)
            {
                args.IgnoreAllWarnings = viewModel.IgnoreAllWarnings;
                args.ApplyToAllThisType = viewModel.ApplyToAllThisType;
                // ElementAtOrDefault gives null when OptionList is null or the index is out of
                // range. For example, with three options, index 5 or -1 leaves SelectedOption
                // null.
                warning.SelectedOption = warning.OptionList?.ElementAtOrDefault(viewModel.SelectedIndex);
            }
        }

        /// <summary>
        /// Every message box has only an OK button and no returned answer. The details may be null.
        /// </summary>
        private void ShowMessage(string caption, string message, string details, MessageBoxWindowIcons icon, string helpPage)
        {
            var viewModel = new MessageBoxViewModel(caption, message)
            {
                Details = details,
                HeaderIcon = icon,
                Buttons = MessageBoxWindowButtons.OK,
                HelpPage = helpPage
            };
            var dialog = new PrileliaDialog(viewModel);
            SetCurrentOwnerHwnd(dialog);
            dialog.ShowDialog();
        }

        protected void SetCurrentOwnerHwnd(Window window)
        {
            SetCurrentOwnerHwnd(window, ProductState);
        }

        /// <summary>
        /// Being static, this lets code without an ExceleratorUI instance parent its windows the
        /// same way.
        /// </summary>
        public static void SetCurrentOwnerHwnd(Window window, IProductState productState)
        {
            // With no window, no settings, no OwnerHwnd key or a null value, the window is shown
            // unowned and nothing is thrown.
            if (window == null || productState?.Settings == null
                || !productState.Settings.TryGetValue("OwnerHwnd", out var ownerHwnd) || ownerHwnd == null)
            {
                return;
            }
            // Convert.ToInt64 accepts a stored number or numeric string and throws if the value
            // cannot be converted.
            new WindowInteropHelper(window).Owner = new IntPtr(Convert.ToInt64(ownerHwnd));
        }
    }
}
