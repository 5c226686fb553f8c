/*
 * Backs the wizard's options page, whose flags choose which prices the download skips and where it
 * starts on the sheet. OnEnter loads the saved choices from the settings file each subclass names.
 * The view binds to them, and OnLeave writes them back, so the choices carry over from one run to
 * the next. GetDownloadType turns the two skip flags into a combined flags value for the download.
 */
using System.Windows;
using System.Windows.Controls;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types.PriceBands;
using Prilelia.Excelerator.UI.Wizard;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.CommonWizard.Screens
{
    /// <summary>
    /// The download options page: where the download starts on the sheet (when ShowStartOptions)
    /// and which prices are left out. The choices are kept in the settings file the wizard names.
    /// </summary>
    public abstract class DownloadOptionsBaseVM : WizardPageVM
    {
        /// <summary>
        /// May be null; loading and saving are then both skipped and the properties keep their
        /// current values.
        /// </summary>
        private readonly ISettingsService _settingsService;

        protected DownloadOptionsBaseVM(WizardViewModel wizardViewModel, ISettingsService settingsService)
            : base(wizardViewModel, Steps.Options, "Download Options")
        {
            _settingsService = settingsService;
        }

        protected abstract UserControl GetNewView();

        protected abstract string SettingsFileName { get; }

        public bool ShowStartOptions { get; set; }

        public DownloadClearOptionEnum DownloadStartPosition { get; set; }

        public bool IgnoreZeroValue { get; set; }

        public bool IgnoreUseStandard { get; set; }

        /// <summary>
        /// Zero prices and prices marked to use the standard price are left out as the options say.
        /// </summary>
        public PriceBandDownloadType GetDownloadType()
        {
            // Flags combine: with both options on the result is IgnoreZeroPrice |
            // IgnoreStandardPrice, and with neither it stays None.
            var downloadType = PriceBandDownloadType.None;
            if (IgnoreZeroValue) downloadType |= PriceBandDownloadType.IgnoreZeroPrice;
            if (IgnoreUseStandard) downloadType |= PriceBandDownloadType.IgnoreStandardPrice;
            return downloadType;
        }

        protected override UserControl CreateView()
        {
            var view = GetNewView();
            view.DataContext = this;
            // The start-position buttons are wired only when the subclass's view is the price band
            // download options control; any other view only gets its data context.
            if (view is PriceBandDownloadBrowseOptions options)
            {
                StartOption(options.rbClearBeforeDownload, DownloadClearOptionEnum.ClearAll);
                StartOption(options.rbAppend, DownloadClearOptionEnum.Append);
                StartOption(options.rbAppendFromCurrent, DownloadClearOptionEnum.AppendFromCurrent);
            }
            return view;
        }

        private void StartOption(RadioButton button, DownloadClearOptionEnum position)
        {
            // ShowStartOptions is read once, when the view is first made, so changing it later
            // does not show or hide the buttons.
            button.Visibility = ShowStartOptions ? Visibility.Visible : Visibility.Collapsed;
            // The check state is set before the Checked handler is attached, so this initial check
            // does not write back to DownloadStartPosition.
            button.IsChecked = DownloadStartPosition == position;
            // Only a button becoming checked changes the position; unchecking does nothing.
            button.Checked += (sender, e) => DownloadStartPosition = position;
        }

        public override void OnEnter()
        {
            // When there is no service or no saved settings, the current values are kept
            // unchanged.
            var settings = _settingsService?.GetSettings<PriceBandDownloadSettings>(SettingsFileName, new TaskServiceArgs());
            if (settings != null)
            {
                IgnoreZeroValue = settings.IgnoreZeroValue;
                IgnoreUseStandard = settings.IgnoreUseStandard;
                DownloadStartPosition = settings.DownloadClearOption;
            }
        }

        public override void OnLeave(bool isFinishing)
        {
            // Saved on every leave, whether going back, going forward or finishing, because
            // isFinishing is not checked.
            _settingsService?.SaveSettings(SettingsFileName, new PriceBandDownloadSettings
            {
                IgnoreZeroValue = IgnoreZeroValue,
                IgnoreUseStandard = IgnoreUseStandard,
                DownloadClearOption = DownloadStartPosition
            }, new TaskServiceArgs());
        }
    }
}
