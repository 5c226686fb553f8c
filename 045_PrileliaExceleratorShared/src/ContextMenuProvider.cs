/*
 * Builds the extra entries of Excel's "Cell" right-click menu for the active workbook and routes
 * clicks on them back to the loader. ShowContextMenu asks GetContextMenu which component applies,
 * compares the result with what is already shown through SubMenuEquals, and rebuilds the buttons
 * only when something changed. A component applies when the workbook has a custom document
 * property with its name set to "TRUE" or "YES". Clicks arrive in ContextMenuItemClickHandler,
 * which finds the item again in the cached list and passes it to the loader stored by the last
 * ShowContextMenu call.
 */
using Prilelia.Excelerator.Menu;
using System;
using System.Collections.Generic;
using System.Linq;
using WinControl = System.Windows.Forms.Control;
using WinForm = System.Windows.Forms.Form;
using Excel = Microsoft.Office.Interop.Excel;
using Office = Microsoft.Office.Core;

namespace Prilelia.Excelerator.Shared
{
    public partial class ContextMenuProvider
    {
        private Excel.Application _excelApp;
        private string _componentName;
        /// <summary>
        /// Items currently shown. They are used for change detection and for looking items up again
        /// when a button is clicked.
        /// </summary>
        private List<SubMenuItem> _currentSubMenuItems;
        /// <summary>
        /// Buttons added to the menu, kept so they can be taken off again and so their count
        /// locates the group separator.
        /// </summary>
        private List<Office.CommandBarButton> _existingButtons = new List<Office.CommandBarButton>();
        /// <summary>
        /// Loader from the most recent ShowContextMenu call. The click handler sends its calls
        /// here.
        /// </summary>
        private ExceleratorLoader _container;

        public ContextMenuProvider(Excel.Application excelApp)
        {
            this._excelApp = excelApp;
        }

        public void ShowContextMenu(ExceleratorLoader excelLoader)
        {
            _container = excelLoader;

            var menuOptions = GetContextMenu(excelLoader);
            // No registered component with right-click items, so any buttons left from before are
            // taken off.
            if (menuOptions.subMenuItems == null)
            {
                RemoveExistingContextButtons();
                return;
            }
            //if componentname is still the same and the context menu is still the same
            //there is nothing to do
            if ((_componentName ?? "") == (menuOptions.componentName ?? "") &&
                SubMenuEquals(menuOptions.subMenuItems,_currentSubMenuItems))
            {
                return;
            }

            // Menu differs in component or items, so the old buttons are removed before the new
            // list is cached and added.
            _componentName = menuOptions.componentName;

            RemoveExistingContextButtons();
            _currentSubMenuItems = menuOptions.subMenuItems;
            AddRightClickSubItems(menuOptions.menuIndex, menuOptions.subMenuItems);
        }

        private bool SubMenuEquals(List<SubMenuItem> lt1, List<SubMenuItem> lt2)
        {
            // Treats two null lists as equal and one null list as different. Otherwise it compares
            // position by position, so the same items in a different order count as a change; null
            // Caption, Tag or MethodName count as "".
            if (lt1 == null && lt2 == null)
                return true;
            if (lt1 == null && lt2 != null)
                return false;
            if (lt1 != null && lt2 == null)
                return false;
            //both are not null
            if (lt1.Count != lt2.Count)
                return false;
            var loopValue = lt1.Count - 1;
            for (int i = 0; i <= loopValue; i++)
            {
                if ((lt1[i].Caption ?? "") != (lt2[i].Caption ?? ""))
                    return false;
                if ((lt1[i].Tag ?? "") != (lt2[i].Tag ?? ""))
                    return false;
                if ((lt1[i].MethodName ?? "") != (lt2[i].MethodName ?? ""))
                    return false;

            }
            return true;
        }
        
        public void DirectBrowseInvocation(List<ExceleratorLoader> containers)
        {
        }

        private (List<SubMenuItem> subMenuItems, int menuIndex, string componentName) GetContextMenu(ExceleratorLoader excelLoader)
        {
            (List<SubMenuItem> subMenuItems, int menuIndex, string componentName) contextMenu = (null, -1, null);
            var registeredComponentNames = new List<string>();
            var workbookProperties = _excelApp.ActiveWorkbook.CustomDocumentProperties;
            foreach (Office.DocumentProperty customDocumentProperty in workbookProperties)
            {
                // The check is case-insensitive through ToUpper, so "True", "yes" and "YES" all
                // register the property's name as a component.
                if (customDocumentProperty.Value.ToString().ToUpper() == "TRUE" || customDocumentProperty.Value.ToString().ToUpper() == "YES")
                {
                    registeredComponentNames.Add(customDocumentProperty.Name);
                }
            }

            contextMenu.menuIndex = -1;
            foreach (var item in excelLoader.GetContextMenuItems())
            {
                // menuIndex is the position of the item in GetContextMenuItems, counted from 0.
                // Items that are skipped still advance it, so if the third item is the first
                // match, the index is 2.
                contextMenu.menuIndex++;
                if (registeredComponentNames.Contains(item.ComponentName))
                {
                    var menuItems = excelLoader.RightClickMenuItems(item.ComponentName);
                    // A registered component with no right-click items is passed over and the
                    // search goes on.
                    if (menuItems == null || menuItems.Count == 0)
                        continue;
                    // The first match wins. Its fixed SubMenuItems come first, then one
                    // SubMenuItem for each entry from RightClickMenuItems.
                    contextMenu.subMenuItems = new List<SubMenuItem>();
                    contextMenu.subMenuItems.AddRange(item.SubMenuItems);
                    contextMenu.subMenuItems.AddRange(menuItems.Select(x => new SubMenuItem(x)));
                    contextMenu.componentName = item.ComponentName;
                    break;
                }
            }

            return contextMenu;
        }

        private bool IsPartOfAnyRange()
        {
            // True when the active cell lies inside the range of any defined name in the
            // application.
            return _excelApp.Names.Cast<Excel.Name>().Any(r => _excelApp.Intersect(r.RefersToRange, _excelApp.ActiveCell) != null);
        }

        private void AddRightClickSubItems(int contextMenuIndex, List<SubMenuItem> subMenuItems)
        {
            bool addGroup = false;
            // The buttons are added from a reversed copy, so the caller's list keeps its order.
            var invertedMenuItems = new List<SubMenuItem>(subMenuItems);
            invertedMenuItems.Reverse();
            foreach (var menuItem in invertedMenuItems)
            {
                _existingButtons.Add(AddSubMenuItem(contextMenuIndex, menuItem));
                addGroup = true;

            }

            if (addGroup)
            {
                // CommandBar controls are numbered from 1. With 3 tracked buttons this sets
                // BeginGroup on control 4, which puts a separator between the added block and the
                // controls after it.
                _excelApp.CommandBars["Cell"].Controls[_existingButtons.Count + 1].BeginGroup = true;
            }
        }

        private void ContextMenuItemClickHandler(Office.CommandBarButton ctrl, ref bool cancelDefault)
        {
            // Expects a Tag of four '_'-separated parts with a numeric second part, such as
            // "p_3_0_Edit". Any other shape is ignored.
            string[] buttonSplit = ((Office._CommandBarButton)ctrl).Tag.Split('_');
            if (buttonSplit.Length != 4) return;  // name not in correct format
            if (Microsoft.VisualBasic.Information.IsNumeric(buttonSplit[1]) == false) return;

            string captionFromButton = ((Office._CommandBarButton)ctrl).Caption;
            Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(buttonSplit[2]);
            string tagFromButton = buttonSplit[3];

            // The item is found again by caption together with the fourth Tag part. If two items
            // share both, the first one is used.
            var menuItem = _currentSubMenuItems.Where(s => (s.Caption ?? "") == (captionFromButton ?? "") && (s.Tag ?? "") == (tagFromButton ?? "")).FirstOrDefault();
            if (menuItem != null)
            {
                // The active cell's value goes to the loader as a string, along with the current
                // component name.
                _container.HandleContextMenu(_componentName, menuItem, Microsoft.VisualBasic.CompilerServices.Conversions.ToString(_excelApp.ActiveCell.Value));
            }
        }

        private void OnKeyPress()
        {

        }



    }
}
