/*
 * Shows a ResizeRangesUC control in a validating button form and puts keyboard focus on its rows
 * text box once the form is set up. It also adds a check box to the left of the buttons, bound to
 * the data context's IgnoreAllFormatting property.
 */
using Prilelia.Excelerator.UI.UserControls;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Prilelia.Excelerator.UI.Views
{
    public class ResizeRangesForm : ButtonFormWithValidation<ResizeRangesUC>
    {
        #region Protected Methods

        protected override void InitForm()
        {
            base.InitForm();
            // Runs after base.InitForm, so the focus is set once the base setup has finished.
            this.UserControlToShow.TxtResizeRows.Focus();

        }

        #endregion

        #region "CreateButtonLeftSide"

        protected override StackPanel CreateButtonLeftSide()
        {
            StackPanel leftStackPanel = new StackPanel();
            // Check box for Ignore Formatting
            CheckBox chkBoxIngoreFormatting = new CheckBox();
            // With no explicit source, the path resolves against the check box's inherited
            // DataContext. IsChecked binds two-way by default, so ticking the box writes back to
            // IgnoreAllFormatting.
            var ignoreFormattingChkfbinding = new System.Windows.Data.Binding("IgnoreAllFormatting");
            chkBoxIngoreFormatting.SetBinding(CheckBox.IsCheckedProperty, ignoreFormattingChkfbinding);
            chkBoxIngoreFormatting.HorizontalAlignment = HorizontalAlignment.Left;
            chkBoxIngoreFormatting.FontFamily = new FontFamily("BoldFont");
            chkBoxIngoreFormatting.FontSize = 14;
            chkBoxIngoreFormatting.VerticalAlignment = VerticalAlignment.Center;
            chkBoxIngoreFormatting.VerticalContentAlignment = VerticalAlignment.Center;
            // Left margin of 10 and top margin of 5, so the check box does not sit against the
            // form edge.
            chkBoxIngoreFormatting.Margin = new Thickness(10, 5, 0, 0);
            chkBoxIngoreFormatting.ToolTip = @"Tick this to not apply any formatting to the resized ranges.";
            chkBoxIngoreFormatting.Content = "Do not apply any formatting?";
            leftStackPanel.Children.Add(chkBoxIngoreFormatting);
            return leftStackPanel;
        }

        #endregion
    }
}
