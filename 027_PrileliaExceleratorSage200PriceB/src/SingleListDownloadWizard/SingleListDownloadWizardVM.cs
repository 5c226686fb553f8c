/*
 * Wizard view model for the single-list download that passes its steps, caption and caption flag
 * (true by default) to WizardViewModel unchanged.
 */
using Prilelia.Excelerator.UI.Wizard;
using Prilelia.Wpf.ViewModels;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.SingleListDownloadWizard
{
    public class SingleListDownloadWizardVM : WizardViewModel
    {
        public SingleListDownloadWizardVM(IList<WizardStep> steps, string caption, bool showCaption = true) : base(steps, caption, showCaption)
        {
        }
    }
}
