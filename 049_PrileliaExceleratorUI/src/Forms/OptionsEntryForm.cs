/*
 * Builds a user-options dialog with OK and Cancel buttons around an OptionsViewModel tied to the
 * given configuration service. It then defers filling the options list and applying the caller's
 * title until the dispatcher is idle.
 */
using System;
using System.Windows.Threading;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.Enums;

namespace Prilelia.Excelerator.UI.Forms
{
    public class OptionsEntryForm : ButtonFormWithValidation<UserControls.UserOptions>
    {
        private readonly IOptionsConfigurationService _optionsConfigurationService;

        public OptionsEntryForm(IOptionsConfigurationService optionConfigurationService, string title, string helpPage)
        {
            _optionsConfigurationService = optionConfigurationService ?? throw new ArgumentNullException("optionConfigurationService");
            ViewModel = new OptionsViewModel(_optionsConfigurationService)
            {
                Caption = "User Options",
                Buttons = MessageBoxWindowButtons.OKCancel,
                HelpPage = helpPage
            };

            // At ContextIdle priority this runs after the constructor returns, so the caption
            // reads "User Options" until then; it relies on ViewModel still being an
            // OptionsViewModel.
            Dispatcher.BeginInvoke(DispatcherPriority.ContextIdle, new Action(() =>
            {
                (ViewModel as OptionsViewModel).SetOptionsList();
                ViewModel.Caption = title;
            }));
        }
    }
}
