/*
 * Describes one module of the add-in: its caption, assembly, position, flags and menu lists, plus
 * links to the ribbon group, command-bar popup, plugins and customisations that belong to it. The
 * data-contract members hold the persisted definition. The collection getters create their lists
 * on first access, so callers never see null, even after deserialization leaves the private fields
 * unset. CopyFrom takes the persisted settings from another definition, and SetVisibility toggles
 * whichever UI element has been assigned.
 */
using log4net;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Plugin;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using System.Windows.Forms;
using System.Runtime.Serialization;
using AddinExpress.MSO;

namespace Prilelia.Excelerator.Shared
{
    [DataContract]
    public class ExceleratorModuleDef
    {
        /// <summary>
        /// The private backing fields are serialized under the public names, while all reads go
        /// through the lazy getters below.
        /// </summary>
        [DataMember(Name = "LargeMenuItems")]
        private List<ExMenuItem> _LargeMenuItems;
        [DataMember(Name = "MenuItems")]
        private List<ExMenuItem> _MenuItems;

        [DataMember]
        public bool DontShowTools { get; set; }
        [DataMember]
        public bool DontShowValidation { get; set; }
        [DataMember]
        public bool DontShowAdmin { get; set; }
        [DataMember]
        public bool DontShowFastEntry { get; set; }

        [DataMember(Name = "ContextMenu")]
        private ContextMenu _ContextMenu;

        /// <summary>
        /// Returns the same list instance on every call, so callers add items to it directly rather
        /// than assigning a new list.
        /// </summary>
        public List<ExMenuItem> LargeMenuItems
        {
            get
            {
                if (_LargeMenuItems == null)
                {
                    _LargeMenuItems = new List<ExMenuItem>();
                }
                return _LargeMenuItems;
            }
        }

        public List<ExMenuItem> MenuItems
        {
            get 
            {
                if (_MenuItems == null)
                {
                    _MenuItems = new List<ExMenuItem>();
                }
                return _MenuItems;
            }
        }

        [DataMember]
        public string Caption { get; set; }

        [XmlIgnore]
        public ImageList CustomImageList { get; set; }

        [DataMember]
        public string AssemblyName { get; set; }
        [DataMember]
        public string AssemblyType { get; set; }
        [DataMember]
        public int Position { get; set; }
        public ContextMenu ContextMenu 
        {
            get
            {
                if (_ContextMenu == null)
                {
                    _ContextMenu = new ContextMenu();
                }
                return _ContextMenu;
            }
        }

        /// <summary>
        /// Copies the scalar settings and both menu lists; DontShowFastEntry, ContextMenu, Path,
        /// ModuleName and the runtime links keep their current values.
        /// </summary>
        public void CopyFrom(ExceleratorModuleDef source)
        {
            AssemblyName = source.AssemblyName;
            AssemblyType = source.AssemblyType;
            Caption = source.Caption;
            DontShowAdmin = source.DontShowAdmin;
            DontShowTools = source.DontShowTools;
            DontShowValidation = source.DontShowValidation;
            // The large list is shared by reference with the source, so later edits through either
            // definition show on both.
            _LargeMenuItems = source.LargeMenuItems;
            // The snapshot is taken before Clear, so copying a definition onto itself does not
            // empty the list it reads from.
            var sourceMenuItems = source.MenuItems.ToList();
            MenuItems.Clear();
            MenuItems.AddRange(sourceMenuItems);
            CustomImageList = source.CustomImageList;
            Position = source.Position;
        }

        /// <summary>
        /// These UI links are not data members, so they are never persisted.
        /// </summary>
        public ADXRibbonGroup RibbonGroup { get; set; }
        public ADXCommandBarPopup Popup { get; set; }

        [DataMember]
        public string Path { get; set; }

        [XmlIgnore]
        public ExceleratorBase ExObject { get; set; }

        /// <summary>
        /// Either element may be unset, and only the ones present are changed.
        /// </summary>
        public void SetVisibility(bool value)
        {
            if (Popup != null)
            {
                Popup.Visible = value;
            }
            if (RibbonGroup != null)
            {
                RibbonGroup.Visible = value;
            }
        }

        private List<IExClientPlugin> _exPluginModuleDefList;
        public List<IExClientPlugin> PluginMenuItems
        {
            get
            {
                if (_exPluginModuleDefList == null)
                {
                    _exPluginModuleDefList = new List<IExClientPlugin>();
                }
                return _exPluginModuleDefList;
            }
        }

        /// <summary>
        /// True when the plugins at least match the other items combined. For example, 2 plugins
        /// with 1 large and 1 ordinary item gives 2 &gt;= 2, which is true; a module with no items
        /// at all gives 0 &gt;= 0, also true.
        /// </summary>
        public bool IsPluginGroup()
        {
            return (PluginMenuItems.Count >= LargeMenuItems.Count + MenuItems.Count);
        }

        [DataMember]
        public string ModuleName { get; set; }

        private List<Prilelia.Excelerator.Plugin.Types.ICustomisationStartup> _customisationItems;

        /// <summary>
        /// The customisations (user extensions) whose assembly types name this module.
        /// </summary>
        public List<Prilelia.Excelerator.Plugin.Types.ICustomisationStartup> CustomisationItems
        {
            get
            {
                if (_customisationItems == null)
                {
                    _customisationItems = new List<Prilelia.Excelerator.Plugin.Types.ICustomisationStartup>();
                }
                return _customisationItems;
            }
        }
    }
}
