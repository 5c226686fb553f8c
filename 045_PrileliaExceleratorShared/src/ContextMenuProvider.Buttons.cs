using Office = Microsoft.Office.Core;

namespace Prilelia.Excelerator.Shared
{
    public partial class ContextMenuProvider
    {
        /// <summary>
        /// Puts the item at the top of Excel's cell menu. Its tag, "Excelerator_menu_position_tag",
        /// is what the click handler reads back.
        /// </summary>
        private Office.CommandBarButton AddSubMenuItem(int contextMenuIndex, SubMenuItem menuItem)
        {
            var button = (Office.CommandBarButton)_excelApp.CommandBars["Cell"].Controls.Add(Office.MsoControlType.msoControlButton, Before: 1, Temporary: true);
            button.Caption = menuItem.Caption;
            button.Tag = $"Excelerator_{contextMenuIndex}_{_existingButtons.Count}_{menuItem.Tag}";
            button.Click += ContextMenuItemClickHandler;
            return button;
        }

        /// <summary>
        /// Takes the buttons added for the last component off the cell menu.
        /// </summary>
        private void RemoveExistingContextButtons()
        {
            foreach (var button in _existingButtons)
            {
                button.Click -= ContextMenuItemClickHandler;
                button.Delete();
            }
            _existingButtons.Clear();
            _currentSubMenuItems = null;
        }
    }
}
