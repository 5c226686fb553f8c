using Prilelia.Excelerator.UI.ViewModels;
using C1.WPF;
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Prilelia.Wpf.Themes.Extensions;
using Prilelia.Excelerator.Types;
using System.Windows.Threading;

namespace Prilelia.Excelerator.UI.UserControls
{
    ///<summary>
    /// Logic behind the visible portion of the SmartDesigner, utilised in the RangeConfigdockpane
    /// </summary>
    public partial class DesignerTreeViewControl : UserControl
    {
        // This is used to ignore the Menu option "contextmenu" selectionchanged event 
        // when we empty the selection. This is a work around for the list
        // which contains checkboxs where we must empty the selection each time
        // a different option is selected.
        private bool _ignoreMenuOptionSelectionChange = false;

        /// <summary>
        /// Constructor
        /// </summary>
        public DesignerTreeViewControl()
        {


            InitializeComponent();

            //Register to get unhandled exceptions
            if (Dispatcher.CurrentDispatcher != null)
            {
                // Handling here marks every UI-thread exception as handled for the whole
                // dispatcher, not just this control. Each new instance adds another handler, so
                // one exception can show several message boxes.
                Dispatcher.CurrentDispatcher.UnhandledException += (o, e) =>
                {
                    MessageBox.Show("An unhandled exception just occurred: " + e.Exception.Message, "Exception Sample", MessageBoxButton.OK, MessageBoxImage.Warning);
                    //We are telling the dispatcher that we have handled the exception,
                    //so the application is not terminated.
                    e.Handled = true;
                };
            }

            if (AppDomain.CurrentDomain != null)
            { //here we will catch a thread that is running on a different synchronization context
                // This event cannot prevent termination. It only shows a message before the
                // process ends, and it carries no exception text.
                AppDomain.CurrentDomain.UnhandledException += (o, e) =>
                {
                    MessageBox.Show("An unhandled exception just occurred: ");
                };
            }


        }

        private void MenuOption_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Ignore the event in the situation when we empty the selection.
            if (this._ignoreMenuOptionSelectionChange)
                return;

            var listView = (ListView)sender;
            var menuItem = (MenuOptionVM)listView.SelectedItem;

            // If there is nothing selected, then do nothing!
            if (menuItem == null)
                return;

            // If the menu item contains a checkbox then toggle the
            // checkbox, don't call the underlying method.
            if (menuItem.ShowCheckBox)
            {
                // Toggling IsActive changes the checkbox through its TwoWay binding, which raises
                // Checked or Unchecked, and that handler calls InvokeMethod. The return here keeps
                // OnSelected from running twice.
                menuItem.IsActive = !menuItem.IsActive;
                return;
            }
            else if (!menuItem.ShowCheckBox)
            {
                // Only options without a checkbox close the drop-down, so checkbox options can be
                // toggled repeatedly while the menu stays open.
                this.BtnDropDown.IsDropDownOpen = false;
            }


            this.InvokeMethod(menuItem);
        }

        private void OptionCheckBox_Checked(object sender, RoutedEventArgs e)
        {
            var checkBox = (CheckBox)sender;
            // The DataContext is the MenuOptionVM that the ItemTemplate row is bound to.
            var menuItem = (MenuOptionVM)checkBox.DataContext;

            this.InvokeMethod(menuItem);
        }


        private void InvokeMethod(MenuOptionVM menuItem)
        {
            // Clear raises SelectionChanged again with nothing selected. The flag set below makes
            // that event a no-op, so the same option can be picked again and fire once more.
            if (menuItem.OnSelected != null)
                menuItem.OnSelected.Invoke(menuItem);

            // This prevents the ContextMenu from closing after a menu option
            // is selected.
            this._ignoreMenuOptionSelectionChange = true;
            // We need to empty the selection after each menu option selection
            // because if the user decides to toggle the same checkbox again,
            // the Checked+UnChecked events will not triggered. Alternatively, without
            // the emptying of the selection it will cause the menu options
            // to be available, however, their checkbox will not show "unticked" which
            // is a confusing user experience.
            this.MenuOption.SelectedItems.Clear();
            // The flag has to be reset after Clear, or every later selection would be ignored. It
            // is not reset if Clear throws.
            this._ignoreMenuOptionSelectionChange = false;
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // Create the accent colors from the primary theme accent color.

            var accentColorBrush = this.TryFindResource("AccentColorBrush") as System.Windows.Media.SolidColorBrush; 

            if (accentColorBrush != null)
            {
                // Accent brushes are written into this control's own Resources. If no
                // AccentColorBrush is found, the theme defaults stay in place.
                accentColorBrush.Color.CreateAccentColors(this.Resources);
            }
            
        }

        #region Maks Numeric Input
        // --- Logic for masking manual input only to numeric ------------------------------------------

        /// <summary>
        /// Prevent not numeric inputs
        /// </summary>
        private void MaskNumericInput(object sender, TextCompositionEventArgs e)
        {
            e.Handled = !TextIsNumeric(e.Text);
        }

        /// <summary>
        /// Prevent not numeric copy+pastes
        /// </summary>
        private void MaskNumericPaste(object sender, DataObjectPastingEventArgs e)
        {
            if (e.DataObject.GetDataPresent(typeof(string)))
            {
                string text = (string)e.DataObject.GetData(typeof(string));
                // Typed keys are filtered in PreviewTextInput, but pasting bypasses that filter.
                // This check stops pasted non-numeric text, and anything that is not a string is
                // always cancelled.
                if (!TextIsNumeric(text)) e.CancelCommand();
            }
            else e.CancelCommand();

        }

        /// <summary>
        /// Often there is control characters invoked while typing
        /// (ie backspace). We therefore check for these as well.
        /// </summary>
        private bool TextIsNumeric(string input)
        {
            // Returns true for an empty string, because All is true on no characters, so empty
            // input and empty pastes are let through. Control characters pass so that keys such as
            // backspace are not blocked.
            return (input.All(c => char.IsDigit(c) || char.IsControl(c)));
        }
        #endregion
    }
}
