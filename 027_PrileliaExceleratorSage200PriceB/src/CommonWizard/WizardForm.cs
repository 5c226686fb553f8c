/*
 * Hosts a wizard in a button form. The constructor hands the pages to the wizard view model, the
 * content area binds to the current page's view, and the three buttons bind to that page's
 * commands.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Prilelia.Excelerator.UI.Wizard;
using Prilelia.Wpf;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.CommonWizard
{
    /// <summary>
    /// The window a wizard runs in: the current page's view above its Previous, Next (Finish on
    /// the last page) and Cancel buttons.
    /// </summary>
    public class WizardForm : PrileliaButtonForm
    {
        public WizardForm(WizardViewModel wizardViewModel, List<IWizardPage> pages) : base()
        {
            if (wizardViewModel == null) throw new ArgumentNullException(nameof(wizardViewModel));
            // The pages are handed over before the form's content and buttons are built from
            // CurrentPage.
            wizardViewModel.Initialise(pages);
        }

        protected override FrameworkElement CreateButtonFormContent()
        {
            var page = new ContentControl();
            // The path is resolved against the form's data context, so the shown view follows
            // CurrentPage as it changes.
            page.SetBinding(ContentControl.ContentProperty, new Binding("CurrentPage.View"));
            return page;
        }

        protected override void AddButtons(DockPanel buttonsDockPanel)
        {
            var cancel = BtnCancel;
            // The base form's buttons are reused, with No as Next and Yes as Previous. Each one is
            // stored back because SetupButton takes it by ref and can assign a new one.
            SetupButton(buttonsDockPanel, ref cancel, "btnCancel", "CancelButtonCaption", "CancelButtonTooltip", false, "CurrentPage.PageCancelCommand");
            BtnCancel = cancel;
            var next = BtnNo;
            SetupButton(buttonsDockPanel, ref next, "btnNext", "NoButtonCaption", "NoButtonTooltip", true, "CurrentPage.NextCommand");
            BtnNo = next;
            var previous = BtnYes;
            SetupButton(buttonsDockPanel, ref previous, "btnPrevious", "YesButtonCaption", "YesButtonTooltip", false, "CurrentPage.PreviousCommand");
            BtnYes = previous;
        }
    }
}
