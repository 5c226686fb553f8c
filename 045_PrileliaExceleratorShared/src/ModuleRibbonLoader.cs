using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using AddinExpress.MSO;
using Autofac.Events;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Shared.UserControls;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.UI.Helpers;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// Puts each module on the ribbon as a group of its own: the buttons its definition lists,
    /// then, unless the definition hides them, the range check, fast entry, the range designer and
    /// the module's options. A button's id ends in the module's index, so pressing it creates
    /// (once) and runs that module.
    /// </summary>
    public abstract class ModuleRibbonLoader : IHandleEvent<SpreadsheetSelectionChangedEvent>, IHandleEvent<SpreadsheetStateChangedEvent>
    {
        public delegate void DisableRibbonButtonsEventHandler(bool enable, object excludeButton);
        public delegate void StopAllFastEntryEventHandler();

        /// <summary>
        /// Raised when the ribbon's other buttons must be disabled (the designer is open) or
        /// enabled again.
        /// </summary>
        public event DisableRibbonButtonsEventHandler DisableRibbonButtons;

        /// <summary>
        /// Raised before a module's fast entry starts, since only one module takes fast entry.
        /// </summary>
        public event StopAllFastEntryEventHandler StopAllFastEntry;

        private const string FastEntryTag = "FastEntry";
        private const string DesignTag = "Design";
        private readonly Dictionary<int, ADXRibbonButton> _fastEntryButtons = new Dictionary<int, ADXRibbonButton>();
        private readonly Dictionary<int, ADXRibbonButton> _designButtons = new Dictionary<int, ADXRibbonButton>();
        private ModuleDefinitionList _modules;

        public ImageList ImageList { get; set; }

        public ImageList CommandBarImageList { get; set; }

        /// <summary>
        /// The add-in's components, which the ribbon and command bar controls are created in.
        /// </summary>
        public IContainer Component { get; set; }

        public IAssemblyLoader AssemblyLoader { get; set; }

        public IPaneProvider PaneProvider { get; set; }

        public IEventPublisher EventPublisher { get; set; }

        public IExConfiguration ExConfiguration { get; set; }

        /// <summary>
        /// Told when the designer adds or removes the workbook's browse marker.
        /// </summary>
        public Action<bool> BrowseMarkerChangeHandler { get; set; }

        /// <summary>
        /// The index of the module whose button was pressed last.
        /// </summary>
        public int SelectedGroup { get; set; }

        /// <summary>
        /// The root of the designer's help pages.
        /// </summary>
        protected virtual string HelpPageRoot => null;

        /// <summary>
        /// Adds a group for each module, in the modules' order, to the tab.
        /// </summary>
        public virtual void LoadRibbonGroups(ADXRibbonTab ribbonTab, ModuleDefinitionList modules, string tagPrefix)
        {
            _modules = modules;
            for (int group = 0; group < modules.Count; group++)
            {
                var moduleDef = modules[group];
                var ribbonGroup = new ADXRibbonGroup(Component)
                {
                    Caption = moduleDef.Caption,
                    Id = $"{tagPrefix}_Group_{group}",
                    ImageList = moduleDef.CustomImageList ?? ImageList,
                    Ribbons = ADXRibbons.adxrExcelWorkbook
                };
                int item = 0;
                foreach (var menuItem in moduleDef.LargeMenuItems)
                {
                    ribbonGroup.Controls.Add(CreateModuleButton(tagPrefix, group, item++, menuItem.Caption, menuItem.MethodName, -1, true, false));
                }
                foreach (var menuItem in moduleDef.MenuItems)
                {
                    ribbonGroup.Controls.Add(CreateModuleButton(tagPrefix, group, item++, menuItem.Caption, menuItem.MethodName, -1, false, false));
                }
                if (!moduleDef.DontShowValidation)
                {
                    ribbonGroup.Controls.Add(CreateModuleButton(tagPrefix, group, item++, "Check Ranges", "ValidateRanges", 4, false, false));
                }
                if (!moduleDef.DontShowFastEntry)
                {
                    _fastEntryButtons[group] = CreateModuleButton(tagPrefix, group, item++, "Fast Entry", FastEntryTag, 14, false, true);
                    ribbonGroup.Controls.Add(_fastEntryButtons[group]);
                }
                if (!moduleDef.DontShowTools)
                {
                    _designButtons[group] = CreateModuleButton(tagPrefix, group, item++, "Design", DesignTag, 18, false, true);
                    ribbonGroup.Controls.Add(_designButtons[group]);
                }
                if (!moduleDef.DontShowAdmin)
                {
                    ribbonGroup.Controls.Add(CreateModuleButton(tagPrefix, group, item++, "Options", "EnterOptions", 13, false, false));
                }
                foreach (var plugin in moduleDef.PluginMenuItems)
                {
                    var button = CreateModuleButton(tagPrefix, group, item++, plugin.Caption, null, -1, false, false);
                    button.ScreenTip = plugin.Tooltip;
                    button.OnClick -= ModuleButtonHandler;
                    button.OnClick += (sender, control, pressed) => RunPlugin(plugin, control);
                    ribbonGroup.Controls.Add(button);
                }
                moduleDef.RibbonGroup = ribbonGroup;
                ribbonTab.Controls.Add(ribbonGroup);
            }
        }

        private ADXRibbonButton CreateModuleButton(string tagPrefix, int group, int item, string caption, string methodName, int image, bool large, bool toggle)
        {
            var button = new ADXRibbonButton(Component)
            {
                Caption = caption,
                Id = $"{tagPrefix}_{item}_{group}",
                Tag = methodName ?? string.Empty,
                ImageList = ImageList,
                Image = image,
                Size = large ? ADXRibbonXControlSize.adxrcxcsLarge : ADXRibbonXControlSize.adxrcxcsRegular,
                ToggleButton = toggle,
                Ribbons = ADXRibbons.adxrExcelWorkbook
            };
            button.OnClick += ModuleButtonHandler;
            return button;
        }

        private static int GroupOf(IRibbonControl control)
        {
            return Conversions.ToInteger(control.Id.Split('_')[2]);
        }

        private void ModuleButtonHandler(object sender, IRibbonControl control, bool pressed)
        {
            try
            {
                SelectedGroup = GroupOf(control);
                var button = (ADXRibbonButton)sender;
                switch (button.Tag)
                {
                    case FastEntryTag:
                        SwitchFastEntry(button, pressed);
                        break;
                    case DesignTag:
                        DesignerAfterShowHandler(button);
                        break;
                    default:
                        Interaction.CallByName(AssemblyLoader.CreateObject(control.Id), button.Tag, CallType.Method);
                        break;
                }
            }
            catch (Exception ex)
            {
                AppExceptionHandler(ex);
            }
        }

        private void SwitchFastEntry(ADXRibbonButton button, bool pressed)
        {
            var exBase = AssemblyLoader.CreateObject(SelectedGroup);
            if (pressed)
            {
                OnStopAllFastEntry();
                exBase.StartFastEntry();
            }
            else
            {
                exBase.StopFastEntry();
            }
            button.Pressed = pressed;
        }

        /// <summary>
        /// Stops fast entry in every module, and lets go of their fast entry buttons.
        /// </summary>
        protected void OnStopAllFastEntry()
        {
            StopAllFastEntry?.Invoke();
            EventPublisher?.Publish(new StopAllFastEntryEvent());
            foreach (var button in _fastEntryButtons.Values)
            {
                button.Pressed = false;
            }
        }

        protected void OnDisableRibbonButtons(bool enable, object excludeButton)
        {
            DisableRibbonButtons?.Invoke(enable, excludeButton);
            EventPublisher?.Publish(new RibbonButtonEnableEvent(enable, excludeButton));
        }

        /// <summary>
        /// Shows the range designer of the pressed button's module in its pane, with the ribbon's
        /// other buttons disabled until the designer closes; letting go of the button closes it.
        /// </summary>
        protected virtual void DesignerAfterShowHandler(object toggleButton)
        {
            var button = (ADXRibbonButton)toggleButton;
            if (!button.Pressed)
            {
                PaneProvider.HidePanes();
                OnDisableRibbonButtons(true, null);
                return;
            }
            var exBase = AssemblyLoader.CreateObject(SelectedGroup);
            var factory = new DesignerViewModelFactory(exBase.SpreadsheetAPI, exBase.RangeGroupStatusCache, BrowseMarkerChangeHandler,
                ExConfiguration, () => exBase.ValidateRangesNoUI().ToList(), exBase.BrowseComponentName, EventPublisher, HelpPageRoot);
            var designer = new DesignerControl();
            designer.Initialise(factory.CreateViewModel());
            var pane = PaneProvider.GetPane(ExConfiguration.GetExceleratorSettings().DisplayDesigner);
            if (pane == null)
            {
                button.Pressed = false;
                return;
            }
            pane.CloseSelectedHandler = () =>
            {
                button.Pressed = false;
                OnDisableRibbonButtons(true, null);
            };
            pane.Show(designer);
            OnDisableRibbonButtons(false, toggleButton);
        }

        /// <summary>
        /// Runs a plugin's menu item with its module as the plugin's API.
        /// </summary>
        private void RunPlugin(Prilelia.Excelerator.Types.Plugin.IExClientPlugin plugin, IRibbonControl control)
        {
            try
            {
                SelectedGroup = GroupOf(control);
                var apis = new List<Prilelia.Excelerator.Types.Plugin.IExClientPluginApi>();
                if (AssemblyLoader.CreateObject(control.Id) is Prilelia.Excelerator.Types.Plugin.IExClientPluginApi api)
                {
                    apis.Add(api);
                }
                plugin.Run(apis);
            }
            catch (Exception ex)
            {
                AppExceptionHandler(ex);
            }
        }

        /// <summary>
        /// Joins a module object to the ribbon once it is created: while the module switches its
        /// fast entry off (a browse is open), its fast entry button can't be used.
        /// </summary>
        public void WireInExBase(ExceleratorBase exceleratorBase)
        {
            exceleratorBase.SwitchFastEntryHandler = switchOff =>
            {
                // The module's definition holds it once creation has finished.
                var group = _modules?.FindIndex(x => ReferenceEquals(x.ExObject, exceleratorBase)) ?? -1;
                if (_fastEntryButtons.TryGetValue(group, out var button))
                {
                    button.Enabled = !switchOff;
                }
            };
        }

        /// <summary>
        /// The ribbon's buttons don't depend on the cells selected.
        /// </summary>
        public void Handle(SpreadsheetSelectionChangedEvent @event)
        {
        }

        /// <summary>
        /// Another sheet or workbook: fast entry and the designer belonged to the one before.
        /// </summary>
        public void Handle(SpreadsheetStateChangedEvent @event)
        {
            if (_fastEntryButtons.Values.Any(x => x.Pressed))
            {
                OnStopAllFastEntry();
            }
            if (_designButtons.Values.Any(x => x.Pressed))
            {
                foreach (var button in _designButtons.Values)
                {
                    button.Pressed = false;
                }
                PaneProvider?.HidePanes();
                OnDisableRibbonButtons(true, null);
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
