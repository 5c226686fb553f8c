/*
 * A download options screen for side-by-side price bands built on DownloadOptionsBaseVM,
 * overriding only the view and the settings file name.
 */
using System.Windows.Controls;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Excelerator.Sage200.PriceBands.UI.CommonWizard;
using Prilelia.Excelerator.Sage200.PriceBands.UI.CommonWizard.Screens;
using Prilelia.Excelerator.UI.Wizard;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.SideBySideDownloadWizard.Screens
{
    public class SideBySideDownloadOptionsVM : DownloadOptionsBaseVM
    {
        public SideBySideDownloadOptionsVM(WizardViewModel wizardViewModel, ISettingsService settingsService) : base(wizardViewModel, settingsService)
        {
        }

        /// <summary>
        /// This returns the same PriceBandDownloadBrowseOptions control type that
        /// SingleListDownloadOptionsVM uses, so the two screens differ only in their settings file
        /// name.
        /// </summary>
        protected override UserControl GetNewView()
        {
            return new PriceBandDownloadBrowseOptions();
        }

        /// <summary>
        /// This must stay distinct from "PriceBandsSingleListSettings" so that the two screens'
        /// settings do not collide.
        /// </summary>
        protected override string SettingsFileName
        {
            get { return "PriceBandsSideBySideSettings"; }
        }
    }
}
