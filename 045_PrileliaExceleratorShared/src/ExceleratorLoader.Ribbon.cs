using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using AddinExpress.MSO;
using Autofac.Events;
using Microsoft.VisualBasic;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Shared.UserControls;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Interfaces;
using Excel = Microsoft.Office.Interop.Excel;
using Office = Microsoft.Office.Core;

namespace Prilelia.Excelerator.Shared
{
    public enum RibbonImageSize
    {
        RibbonImageSizeLarge,
        RibbonImageSizeSmall
    }

    /// <summary>
    /// The middle part of a ribbon control's id ("Prefix_100_7"): the product's own controls,
    /// apart from the modules' buttons whose middle part is their place in the module's group.
    /// </summary>
    public enum ExceleratorItemIndex
    {
        MenuOptions = 100
    }

    /// <summary>
    /// This part puts the product on Excel: its ribbon tab with the product's own group and a
    /// group for each module, the command bar with a menu for each module, and runs the modules'
    /// methods for the buttons, the browse key and VBA.
    /// </summary>
    public abstract partial class ExceleratorLoader : IHandleEvent<RibbonButtonEnableEvent>, IHandleEvent<SpreadsheetEditStateChangedEvent>
    {
        private readonly Dictionary<ADXCommandBarButton, string> _moduleCommands = new Dictionary<ADXCommandBarButton, string>();
        private ADXRibbonButton _infoRibbonButton;
        private ADXRibbonButton _helpRibbonButton;
        private ADXCommandBarButton _infoButton;
        private ADXCommandBarButton _helpButton;

        protected ADXCommandBarPopup _adxExPopup;
        protected ADXRibbonGroup _adxExRibbonGroup;

        protected ExceleratorLoader()
        {
        }

        protected ExceleratorLoader(IPaneProvider paneProvider, IAssemblyLoader assemblyLoader, ModuleRibbonLoader moduleRibbonLoader, IEventPublisher eventPublisher)
        {
            PaneProvider = paneProvider ?? throw new ArgumentNullException(nameof(paneProvider));
            AssemblyLoader = assemblyLoader ?? throw new ArgumentNullException(nameof(assemblyLoader));
            ModuleRibbonLoader = moduleRibbonLoader ?? throw new ArgumentNullException(nameof(moduleRibbonLoader));
            EventPublisher = eventPublisher;
        }

        public Excel.Application ExcelApp { get; set; }

        public Prilelia.Excelerator.Interfaces.ISpreadsheetAPI SpreadsheetAPI { get; set; }

        public ModuleRibbonLoader ModuleRibbonLoader { get; set; }

        public IEventPublisher EventPublisher { get; set; }

        public IPaneProvider PaneProvider { get; set; }

        public ADXRibbonTab ExceleratorRibbonTab { get; set; }

        public ADXCommandBar ExceleratorCommandbar { get; set; }

        protected ADXRibbonGroup AdxExRibbonGroup => _adxExRibbonGroup;

        /// <summary>
        /// The running number that makes the ids of the product's own ribbon controls unique.
        /// </summary>
        protected int ControlIndex { get; set; }

        /// <summary>
        /// Images a product gives its modules' groups in place of the ribbon's image list.
        /// </summary>
        protected ImageList CustomImageList { get; } = new ImageList();

        protected bool BrowseEnabled { get; private set; } = true;

        protected abstract string TagPrefix { get; }

        protected abstract string RibbonCaption { get; }

        protected abstract string CommandBarPopupCaption { get; }

        /// <summary>
        /// The tag of the product's own command bar buttons, "{0}" being the button's name.
        /// </summary>
        protected virtual string ControlGroup()
        {
            return "ExceleratorGroup_{0}";
        }

        /// <summary>
        /// Whether the modules' groups show from the start (a product may wait for a logon).
        /// </summary>
        protected virtual bool DefaultGroupVisibility => true;

        protected virtual string HelpUrl => null;

        protected virtual string BrowseHelpPage => null;

        protected virtual ModuleVisibilityToggler GetModuleVisibilityToggler => new ModuleVisibilityToggler(ModuleDefinitionList);

        protected bool HasMoreThanOneExcelerators => ModuleDefinitionList.Count > 1;

        #region Ribbon

        /// <summary>
        /// The tab gets the product's group, with its buttons, then a group for each module.
        /// </summary>
        public virtual void LoadRibbon()
        {
            if (ExceleratorRibbonTab == null)
            {
                return;
            }
            ExceleratorRibbonTab.Caption = RibbonCaption;
            _adxExRibbonGroup = new ADXRibbonGroup(ModuleRibbonLoader.Component)
            {
                Caption = RibbonCaption,
                Id = TagPrefix + "_Group",
                ImageList = ModuleRibbonLoader.ImageList,
                Ribbons = ADXRibbons.adxrExcelWorkbook
            };
            ExceleratorRibbonTab.Controls.Add(_adxExRibbonGroup);
            CreateMenuItems();
            ModuleRibbonLoader.LoadRibbonGroups(ExceleratorRibbonTab, ModuleDefinitionList, TagPrefix);
            SetExceleratorVisibility();
        }

        /// <summary>
        /// The product's own buttons: information on the modules loaded, and help.
        /// </summary>
        protected virtual void CreateMenuItems()
        {
            _infoRibbonButton = CreateRibbonButton("Info", "Information on the modules loaded", 8, false, RibbonButtonHandler);
            _helpRibbonButton = CreateRibbonButton("Help", "Help", 24, false, RibbonButtonHandler);
        }

        protected ADXRibbonButton CreateRibbonButton(string caption, string screenTip, RibbonImageSize imageSize, bool toggleButton)
        {
            var image = ModuleRibbonLoader.ImageList?.Images.IndexOfKey(caption.Replace(" ", "") + ".png") ?? -1;
            var button = CreateRibbonButton(caption, screenTip, image, toggleButton, RibbonButtonHandler);
            button.Size = imageSize == RibbonImageSize.RibbonImageSizeLarge ? ADXRibbonXControlSize.adxrcxcsLarge : ADXRibbonXControlSize.adxrcxcsRegular;
            return button;
        }

        protected ADXRibbonButton CreateRibbonButton(string caption, string screenTip, int image, bool toggleButton, ADXRibbonButton.OnClickEventHandler onClick)
        {
            var button = new ADXRibbonButton(ModuleRibbonLoader.Component)
            {
                Caption = caption,
                ScreenTip = screenTip,
                Id = $"{TagPrefix}_{(int)ExceleratorItemIndex.MenuOptions}_{ControlIndex}",
                ImageList = ModuleRibbonLoader.ImageList,
                Image = image,
                Size = ADXRibbonXControlSize.adxrcxcsLarge,
                ToggleButton = toggleButton,
                Ribbons = ADXRibbons.adxrExcelWorkbook
            };
            ControlIndex += 1;
            button.OnClick += onClick;
            _adxExRibbonGroup.Controls.Add(button);
            return button;
        }

        protected ADXRibbonItem CreateRibbonDropdownItem(ADXRibbonDropDown ribbonDropDown, string caption)
        {
            var item = new ADXRibbonItem(ModuleRibbonLoader.Component)
            {
                Caption = caption,
                Id = $"{TagPrefix}_{(int)ExceleratorItemIndex.MenuOptions}_{ControlIndex}"
            };
            ribbonDropDown.Items.Add(item);
            ControlIndex += 1;
            return item;
        }

        public virtual void RibbonButtonHandler(object sender, IRibbonControl control, bool pressed)
        {
            try
            {
                if (ReferenceEquals(sender, _infoRibbonButton))
                {
                    ShowInfo();
                }
                else if (ReferenceEquals(sender, _helpRibbonButton))
                {
                    ShowHelp();
                }
            }
            catch (Exception ex)
            {
                AppExceptionHandler(ex);
            }
        }

        /// <summary>
        /// Shows or hides the modules' groups and menus, as the product's state asks.
        /// </summary>
        protected void SetExceleratorVisibility()
        {
            foreach (var moduleDef in ModuleDefinitionList)
            {
                moduleDef.SetVisibility(DefaultGroupVisibility);
            }
        }

        /// <summary>
        /// Enables or disables every button on the tab but one (the designer's, while it is open).
        /// </summary>
        public virtual void DisableRibbonButtons(bool enable, object excludeButton)
        {
            if (ExceleratorRibbonTab == null)
            {
                return;
            }
            foreach (var group in ExceleratorRibbonTab.Controls.OfType<ADXRibbonGroup>())
            {
                foreach (var control in group.Controls.Where(x => !ReferenceEquals(x, excludeButton)))
                {
                    control.Enabled = enable;
                }
            }
        }

        public void Handle(RibbonButtonEnableEvent @event)
        {
            DisableRibbonButtons(@event.Enable, @event.ToggleButton);
        }

        /// <summary>
        /// While a cell is being edited Excel takes no commands, so the buttons are disabled.
        /// </summary>
        public void Handle(SpreadsheetEditStateChangedEvent @event)
        {
            DisableRibbonButtons(!@event.IsEditing, null);
        }

        #endregion

        #region Command bar

        /// <summary>
        /// The command bar gets the product's menu: its own buttons, then a menu for each module.
        /// </summary>
        public virtual void LoadCommandBar()
        {
            if (ExceleratorCommandbar == null)
            {
                return;
            }
            _adxExPopup = new ADXCommandBarPopup(ModuleRibbonLoader.Component)
            {
                Caption = CommandBarPopupCaption,
                Tag = string.Format(ControlGroup(), "Popup")
            };
            ExceleratorCommandbar.Controls.Add(_adxExPopup);
            AddPopupButtons();
            LoadPopupForExcelerators(ModuleDefinitionList);
        }

        protected virtual void AddPopupButtons()
        {
            _infoButton = CreateButton(_adxExPopup, "Info", "Info", ADXMsoButtonStyle.adxMsoButtonCaption);
            _helpButton = CreateButton(_adxExPopup, "Help", "Help", ADXMsoButtonStyle.adxMsoButtonCaption);
        }

        /// <summary>
        /// A menu for each module with the buttons its definition lists.
        /// </summary>
        protected virtual void LoadPopupForExcelerators(ModuleDefinitionList exModDefList)
        {
            for (int group = 0; group < exModDefList.Count; group++)
            {
                var moduleDef = exModDefList[group];
                var popup = new ADXCommandBarPopup(ModuleRibbonLoader.Component)
                {
                    Caption = moduleDef.Caption,
                    Tag = $"{TagPrefix}_Popup_{group}"
                };
                int item = 0;
                foreach (var menuItem in moduleDef.LargeMenuItems.Concat(moduleDef.MenuItems))
                {
                    var button = CreateButton(popup, menuItem.Caption, menuItem.Caption, ADXMsoButtonStyle.adxMsoButtonCaption);
                    button.Tag = $"{TagPrefix}_{item++}_{group}";
                    button.ImageList = ModuleRibbonLoader.CommandBarImageList;
                    _moduleCommands[button] = menuItem.MethodName;
                }
                moduleDef.Popup = popup;
                _adxExPopup.Controls.Add(popup);
            }
        }

        protected ADXCommandBarButton CreateButton(ADXCommandBarPopup popup, string caption, string tag, ADXMsoButtonStyle style)
        {
            var button = new ADXCommandBarButton(ModuleRibbonLoader.Component)
            {
                Caption = caption,
                Tag = string.Format(ControlGroup(), tag),
                Style = style
            };
            button.Click += CommandButtonHandler;
            popup.Controls.Add(button);
            return button;
        }

        public virtual void CommandButtonHandler(object sender)
        {
            try
            {
                var button = sender as ADXCommandBarButton;
                if (button == null)
                {
                    return;
                }
                if (ReferenceEquals(button, _infoButton))
                {
                    ShowInfo();
                }
                else if (ReferenceEquals(button, _helpButton))
                {
                    ShowHelp();
                }
                else if (_moduleCommands.TryGetValue(button, out var methodName))
                {
                    Interaction.CallByName(AssemblyLoader.CreateObject(button.Tag), methodName, CallType.Method);
                }
            }
            catch (Exception ex)
            {
                AppExceptionHandler(ex);
            }
        }

        #endregion

        #region Modules

        /// <summary>
        /// Runs a method of the module with this caption, as its button would (VBA's
        /// InvokeMenuOption).
        /// </summary>
        public void RunModuleButton(string moduleCaption, string methodName)
        {
            var group = ModuleDefinitionList.FindIndex(x => x.Caption == moduleCaption);
            if (group < 0)
            {
                throw new ExceleratorException(string.Format("Module {0} not found", moduleCaption));
            }
            Interaction.CallByName(AssemblyLoader.CreateObject(group), methodName, CallType.Method);
        }

        /// <summary>
        /// Runs a method of the module whose factory type this is and returns its result;
        /// typeFound is false when no module has that factory type.
        /// </summary>
        public object RunAssemblyTypesMethod(string assemblyType, string methodName, out bool typeFound, params object[] args)
        {
            var group = ModuleDefinitionList.FindIndex(x => x.AssemblyType == assemblyType);
            typeFound = group >= 0;
            if (!typeFound)
            {
                return null;
            }
            return Interaction.CallByName(AssemblyLoader.CreateObject(group), methodName, CallType.Method, args ?? new object[0]);
        }

        /// <summary>
        /// Opens the browse for the active cell in the module the workbook belongs to (its marker
        /// is a custom property of the workbook). Item1 is whether a browse ran; Item2 and Item3
        /// are the message and help page when none did.
        /// </summary>
        public virtual (bool, string, string) InvokeBrowse()
        {
            if (BrowseEnabled && ExcelApp?.ActiveWorkbook != null)
            {
                var components = MarkedComponents();
                foreach (var moduleDef in ModuleDefinitionList.Where(x => components.Contains(x.ContextMenu.ComponentName ?? "")))
                {
                    var excelerator = AssemblyLoader.CreateObjectLogException(moduleDef, true);
                    if (excelerator != null && excelerator.BrowseAvailableForThisRange() && excelerator.BrowseRanges())
                    {
                        return (true, null, null);
                    }
                }
            }
            return (false, "No browse available for this cell", BrowseHelpPage);
        }

        private List<string> MarkedComponents()
        {
            var components = new List<string>();
            foreach (Office.DocumentProperty property in ExcelApp.ActiveWorkbook.CustomDocumentProperties)
            {
                var value = Convert.ToString(property.Value).ToUpper();
                if (value == "TRUE" || value == "YES")
                {
                    components.Add(property.Name);
                }
            }
            return components;
        }

        protected void SetBrowseEnabled(bool enabled)
        {
            BrowseEnabled = enabled;
        }

        public void StopAllFastEntry()
        {
            foreach (var moduleDef in ModuleDefinitionList.Where(x => x.ExObject != null))
            {
                moduleDef.ExObject.StopFastEntry();
            }
        }

        /// <summary>
        /// Another sheet or workbook is active: what the modules know of the sheet's ranges is
        /// read again.
        /// </summary>
        public void ResetModules()
        {
            foreach (var moduleDef in ModuleDefinitionList.Where(x => x.ExObject != null))
            {
                moduleDef.ExObject.RangeGroupStatusCache.ResetRangeStatus();
            }
        }

        /// <summary>
        /// Another Excel window is active: the panes shown were for the one before.
        /// </summary>
        public void OnWindowsActivate()
        {
            PaneProvider?.HidePanes();
        }

        #endregion

        private void ShowInfo()
        {
            var pane = PaneProvider.GetPane(DisplayOptions.RightPanel);
            pane.Text = "Information";
            ShowInfo(pane);
        }

        /// <summary>
        /// Shows what the product knows of its modules in the pane.
        /// </summary>
        protected virtual void ShowInfo(IControlContainer infoContainer)
        {
            infoContainer.Show(new LoadInformation(ModuleDefinitionList) { AssemblyLoader = AssemblyLoader });
        }

        private void ShowHelp()
        {
            if (!string.IsNullOrWhiteSpace(HelpUrl))
            {
                Process.Start(new ProcessStartInfo(HelpUrl) { UseShellExecute = true });
            }
        }

        protected void AppExceptionHandler(Exception ex)
        {
            if (EventPublisher != null)
            {
                EventPublisher.Publish(new AppExceptionEvent(ex));
            }
            else
            {
                ExceptionHandler.HandleException(ex);
            }
        }
    }
}
