/*
 * A download options screen for single-list price bands that adds only two overrides to
 * DownloadOptionsBaseVM: the view to show and a settings file name.
 */
using System.Windows.Controls;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Excelerator.Sage200.PriceBands.UI.CommonWizard.Screens;
using Prilelia.Excelerator.UI.Wizard;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.CommonWizard.Screens
{
    public class SingleListDownloadOptionsVM : DownloadOptionsBaseVM
    {
        public SingleListDownloadOptionsVM(WizardViewModel wizardViewModel, ISettingsService settingsService) : base(wizardViewModel, settingsService)
        {
        }

        /// <summary>
        /// Each call constructs a fresh PriceBandDownloadBrowseOptions control rather than reusing
        /// one instance.
        /// </summary>
        protected override UserControl GetNewView()
        {
            return new PriceBandDownloadBrowseOptions();
        }

        /// <summary>
        /// The side-by-side options screen returns a different string here, so the two screens
        /// never share this value.
        /// </summary>
        protected override string SettingsFileName
        {
            get { return "PriceBandsSingleListSettings"; }
        }
    }
}
