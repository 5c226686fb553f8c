/*
 * Download dialog that adds three radio buttons choosing how ranges are cleared before rows are
 * written. The saved setting is mapped back to a caption when the buttons are built, and checking
 * a button sets the clear option. Any button click stores the option as its numeric enum value and
 * saves settings, and selecting OK saves them again.
 */
using System.CodeDom;
using System.Windows.Controls;
using System.Windows;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.Properties;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.DTO.Base.Models;
using Prilelia.Wpf;
using Orientation = System.Windows.Controls.Orientation;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public class DownloadForm : BrowseForm
    {
        /// <summary>
        /// The captions double as keys that map the checked button back to an option, so changing a
        /// caption changes what OnRadioSelectionChanged matches.
        /// </summary>
        private const string ClearCaption = "Clear before download";
        private const string AppendCaption = "Append";
        private const string AppendFromCurrentCaption = "Append from current cell";

        /// <summary>
        /// Holds the enum's default value until a radio button's Checked event sets it.
        /// </summary>
        private DownloadClearOptionEnum _downloadClearOption;

        public DownloadClearOptionEnum DownloadClearOption => this._downloadClearOption;


        protected override void OnOKSelected()
        {
            Properties.Settings.Default.Save();
            base.OnOKSelected();
        }

        private RadioButton CreateOpt(string caption, string savedSetting)
        {
            var radioButton = new RadioButton();
            radioButton.GroupName = "DownloadOptions";
            radioButton.Content = caption;
            // The handler is attached before IsChecked is set, so the preselected button raises
            // Checked and sets the option while the panel is being built.
            radioButton.Checked += this.OnRadioSelectionChanged;
            // Null values compare as empty strings, so a button is checked only when the setting
            // equals its caption.
            radioButton.IsChecked = (savedSetting ?? "") == (caption ?? "");
            radioButton.Margin = new Thickness(10);

            radioButton.HorizontalAlignment = System.Windows.HorizontalAlignment.Right;
            radioButton.VerticalAlignment = System.Windows.VerticalAlignment.Center;

            return radioButton;
        }
        /// <summary>
        /// Any button, including Cancel, stores the option as its numeric value and saves it before
        /// the base handler closes the form.
        /// </summary>
        protected override void OnButtonClick(System.Windows.Controls.Button sender)
        {

            // Save / Exit

            Prilelia.Excelerator.UI.Properties.Settings.Default.DefaultDownloadOption = ((int)DownloadClearOption).ToString();
            Prilelia.Excelerator.UI.Properties.Settings.Default.Save();
            base.OnButtonClick(sender);
        }

        private void OnRadioSelectionChanged(object sender, RoutedEventArgs e)
        {
            // A caption that matches none of the three leaves the option unchanged.
            switch ((((RadioButton)sender).Content.ToString() ?? ""))
            {
                case var @case when @case == ClearCaption:
                    this._downloadClearOption = DownloadClearOptionEnum.ClearAll;
                    break;

                case var case1 when case1 == AppendCaption:
                    this._downloadClearOption = DownloadClearOptionEnum.Append;
                    break;

                case var case2 when case2 == AppendFromCurrentCaption:
                    this._downloadClearOption = DownloadClearOptionEnum.AppendFromCurrent;
                    break;
            }
        }

        protected override StackPanel CreateButtonLeftSide()
        {
            base.CreateButtonLeftSide();

            StackPanel firstPanel = new StackPanel();

            firstPanel.Orientation = Orientation.Horizontal;
            var browseControl = BrowseControl;

            var setting = Properties.Settings.Default.DefaultDownloadOption;
            // An empty setting selects the Clear caption. A numeric setting maps to Append,
            // AppendFromCurrent, or otherwise Clear. Non-numeric text is kept as is and checks a
            // button only if it equals a caption.
            if (string.IsNullOrWhiteSpace(setting))
            {
                setting = ClearCaption;
            }
            else if (int.TryParse(setting, out var savedOption))
            {
                setting = savedOption == (int)DownloadClearOptionEnum.Append ? AppendCaption
                    : savedOption == (int)DownloadClearOptionEnum.AppendFromCurrent ? AppendFromCurrentCaption
                    : ClearCaption;
            }

            // Builds a new horizontal panel holding the three options in this order.
            var children = firstPanel.Children;
            children.Add(CreateOpt(ClearCaption, setting));
            children.Add(CreateOpt(AppendCaption, setting));
            children.Add(CreateOpt(AppendFromCurrentCaption, setting));

            return firstPanel;
        }
    }
}
