using System;
using System.Collections.Generic;
using System.Linq;
using log4net;
using Prilelia.Excelerator.Core;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// Base of a product's loader, which puts the modules read by the assembly definitions DAO
    /// on Excel's menus and runs their methods. This part serves the cell's right-click menu:
    /// the modules' context menus, their items for the cell, and the item chosen.
    /// </summary>
    public abstract partial class ExceleratorLoader
    {
        public static readonly ILog Logger = LogManager.GetLogger("Logger");

        public IAssemblyLoader AssemblyLoader { get; set; }

        public IAssemblyDefinitionsDAO AssemblyDefinitionsDAO { get; set; }

        protected ModuleDefinitionList ModuleDefinitionList => AssemblyDefinitionsDAO.GetData();

        /// <summary>
        /// Whether the right-click menu may be offered now (a product may require a logon first).
        /// </summary>
        protected virtual bool CanHandleContextMenu()
        {
            return true;
        }

        /// <summary>
        /// The context menus of the modules that show one, in module order; none when the menu
        /// can't be offered.
        /// </summary>
        public virtual List<ContextMenu> GetContextMenuItems()
        {
            if (!CanHandleContextMenu())
            {
                return new List<ContextMenu>();
            }
            return ModuleDefinitionList.Where(x => x.ContextMenu.ShowContextMenu && !string.IsNullOrWhiteSpace(x.ContextMenu.ComponentName))
                .Select(x => x.ContextMenu).ToList();
        }

        /// <summary>
        /// The items the component's module offers for the active cell.
        /// </summary>
        public List<Menu.RightClickContextMenuItem> RightClickMenuItems(string componentName)
        {
            return GetExcelerator(componentName)?.RightClickMenuItems();
        }

        /// <summary>
        /// Runs the item's method on the component's module, with the cell's value when the
        /// method takes a string.
        /// </summary>
        public void HandleContextMenu(string componentName, SubMenuItem menuItem, string value)
        {
            var excelerator = GetExcelerator(componentName);
            if (excelerator == null || string.IsNullOrWhiteSpace(menuItem?.MethodName))
            {
                return;
            }
            var withValue = excelerator.GetType().GetMethod(menuItem.MethodName, new[] { typeof(string) });
            if (withValue != null)
            {
                withValue.Invoke(excelerator, new object[] { value });
                return;
            }
            var method = excelerator.GetType().GetMethod(menuItem.MethodName, Type.EmptyTypes)
                ?? throw new MissingMethodException(excelerator.GetType().FullName, menuItem.MethodName);
            method.Invoke(excelerator, null);
        }

        private ExceleratorBase GetExcelerator(string componentName)
        {
            var moduleDef = ModuleDefinitionList.FirstOrDefault(x => (x.ContextMenu.ComponentName ?? "") == (componentName ?? ""));
            return moduleDef == null ? null : AssemblyLoader.CreateObjectLogException(moduleDef, true);
        }
    }
}
