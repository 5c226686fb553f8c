/*
 * Download form with a show-hidden-records checkbox added to the end of the base form's left
 * button panel. Ticking or clearing the checkbox raises CheckboxValueChanged with the new checked
 * state, and subscribers decide how to reload the list.
 */
using Prilelia.Excelerator.UI.BrowseCore;
using System;
using System.Windows;
using System.Windows.Controls;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public class DownloadFormTrader : DownloadForm, IDownloadFormTrader
    {
        public event IDownloadFormTrader.CheckboxValueChangedEventHandler CheckboxValueChanged;

        private const string ShowHiddenCaption = "Show Hidden Records ";

        protected override StackPanel CreateButtonLeftSide()
        {
            StackPanel stackPanel = base.CreateButtonLeftSide();
            stackPanel.Children.Add(CreateChk(ShowHiddenCaption));
            return stackPanel;
        }

        protected CheckBox CreateChk(string caption)
        {
            CheckBox checkbox = new CheckBox
            {
                Name = "chkShowHidden",
                Content = caption,
                Visibility = Visibility.Visible,
                Margin = new System.Windows.Thickness(5d),
                HorizontalAlignment = System.Windows.HorizontalAlignment.Right,
                VerticalAlignment = System.Windows.VerticalAlignment.Center
            };
            // Both transitions share one handler, so subscribers get true or false through the
            // same event.
            checkbox.Checked += new RoutedEventHandler(this.RefreshList);
            checkbox.Unchecked += new RoutedEventHandler(this.RefreshList);
            return checkbox;
        }

        private void RefreshList(object sender, EventArgs e)
        {
            // IsChecked is a nullable bool. This handler is attached only to the Checked and
            // Unchecked events of the checkbox above, and those events fire only for the two set
            // states, so Value holds true or false.
            CheckboxValueChanged?.Invoke(((CheckBox)sender).IsChecked.Value);
        }
    }
}
