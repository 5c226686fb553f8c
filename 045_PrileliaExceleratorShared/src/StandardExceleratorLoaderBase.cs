/*
 * Extends the loader for editions where the user's own settings apply. LoadRibbon builds the
 * ribbon through the base and then, unless modules load on demand, creates every module at once.
 * CreateMenuItems adds a Settings button. The overridden click handler catches that button and
 * opens a settings pane, and passes every other button to the base handler.
 */
using System;
using System.Linq;
using AddinExpress.MSO;
using Autofac.Events;
using Prilelia.Excelerator.Shared.UserControls;
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// The loader of a Standard edition product, whose settings are the user's own: a Settings
    /// button edits where the designer and validation results show and whether modules load on
    /// demand, with the modules listed in the user's order. Unless they load on demand, all
    /// modules are created when the ribbon loads.
    /// </summary>
    public abstract class StandardExceleratorLoaderBase : ExceleratorLoader
    {
        private ADXRibbonButton _settingsRibbonButton;

        /// <summary>
        /// A missing configuration or order provider throws ArgumentNullException.
        /// </summary>
        protected StandardExceleratorLoaderBase(IPaneProvider panesProvider, IAssemblyLoader assemblyLoader, IExConfiguration exConfiguration,
            ModuleRibbonLoader moduleRibbonLoader, IEventPublisher eventPublisher, IModuleOrderProvider moduleOrderProvider)
            : base(panesProvider, assemblyLoader, moduleRibbonLoader, eventPublisher)
        {
            ExConfiguration = exConfiguration ?? throw new ArgumentNullException(nameof(exConfiguration));
            ModuleOrderProvider = moduleOrderProvider ?? throw new ArgumentNullException(nameof(moduleOrderProvider));
        }

        protected IExConfiguration ExConfiguration { get; }

        protected IModuleOrderProvider ModuleOrderProvider { get; }

        public override void LoadRibbon()
        {
            base.LoadRibbon();
            // With on-demand loading set, ModuleRibbonLoader's button handlers create a module
            // through AssemblyLoader.CreateObject when one of its buttons is pressed.
            if (!ExConfiguration.GetExceleratorSettings().LoadModulesOnDemand)
            {
                foreach (var moduleDef in ModuleDefinitionList)
                {
                    AssemblyLoader.CreateObjectLogException(moduleDef, true);
                }
            }
        }

        protected override void CreateMenuItems()
        {
            base.CreateMenuItems();
            // The button is kept so that RibbonButtonHandler can tell it apart by reference.
            _settingsRibbonButton = CreateRibbonButton("Settings", "Excelerator settings", 2, false, RibbonButtonHandler);
        }

        public override void RibbonButtonHandler(object sender, IRibbonControl control, bool pressed)
        {
            // An exception while building the settings pane goes to AppExceptionHandler instead of
            // escaping the click.
            if (ReferenceEquals(sender, _settingsRibbonButton))
            {
                try
                {
                    ShowSettings();
                }
                catch (Exception ex)
                {
                    AppExceptionHandler(ex);
                }
                return;
            }
            base.RibbonButtonHandler(sender, control, pressed);
        }

        private void ShowSettings()
        {
            var settings = ExConfiguration.GetExceleratorSettings();
            var entry = new EnterExceleratorSettings();
            // Both lists offer every DisplayOptions name. Their items are strings, so the current
            // values are selected by name and parsed back when OK is pressed.
            var options = Enum.GetNames(typeof(DisplayOptions)).Cast<object>().ToArray();
            entry.DisplayDesigner.Items.AddRange(options);
            entry.DisplayValidation.Items.AddRange(options);
            entry.DisplayDesigner.SelectedItem = settings.DisplayDesigner.ToString();
            entry.DisplayValidation.SelectedItem = settings.DisplayValidation.ToString();
            entry.LoadOnDemand.Checked = settings.LoadModulesOnDemand;
            // The list shows the modules' captions in the saved order, sorted by Order.
            entry.CheckedListBox1.Items.AddRange(ModuleOrderProvider.GetModulesOrder().Select(x => (object)x.Description).ToArray());

            // Settings always show in the right panel, whatever the designer setting says. GetPane
            // returns null only for DoNotDisplay, so pane is set here.
            var pane = PaneProvider.GetPane(DisplayOptions.RightPanel);
            pane.Text = "Settings";
            // Closing without OK leaves the settings untouched.
            entry.CloseEventHandler = pane.CloseSelected;
            entry.OKSelectedHandler = () =>
            {
                // OK changes the settings object that was read and saves it. LoadRibbon reads
                // LoadModulesOnDemand, so a change to it applies the next time the ribbon loads.
                settings.DisplayDesigner = (DisplayOptions)Enum.Parse(typeof(DisplayOptions), Convert.ToString(entry.DisplayDesigner.SelectedItem));
                settings.DisplayValidation = (DisplayOptions)Enum.Parse(typeof(DisplayOptions), Convert.ToString(entry.DisplayValidation.SelectedItem));
                settings.LoadModulesOnDemand = entry.LoadOnDemand.Checked;
                ExConfiguration.SaveExceleratorSettings(settings);
                pane.CloseSelected();
            };
            pane.Show(entry);
        }
    }
}
