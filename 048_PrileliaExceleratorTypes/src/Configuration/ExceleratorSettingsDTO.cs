/*
 * Settings record passed to and from IExConfiguration. It holds where the designer and validation
 * views are shown, module loading and logging switches, the licence method, the plugin path and
 * the printing process port.
 */
namespace Prilelia.Excelerator.Types.Configuration
{
    public class ExceleratorSettingsDTO
    {
        public DisplayOptions DisplayDesigner {get;set;}
        public DisplayOptions DisplayValidation { get; set; }

        public bool LoadModulesOnDemand { get; set; }
        public bool EnableLogging { get; set; }

        public int LicenceMethod { get; set; }

        public string PluginPath { get; set; }

        public int PrintingProcessPort { get; set; }
    }
}
