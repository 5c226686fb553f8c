/*
 * Holds the application's general settings as ConfigurationElement properties: designer and
 * validation display positions, on-demand module loading, logging, a licence method, a plugin
 * folder and a printing port. Category and Description attributes group and label them in a
 * property grid. Each setter writes the bag and raises PropertyChanged. CopyFrom, CopyFromDTO and
 * CreateDTO move the same six values between this element, another instance and
 * ExceleratorSettingsDTO, and LicenceMethod is not among them.
 */
using System;
using System.ComponentModel;
using System.Configuration;
using Microsoft.VisualBasic.CompilerServices;
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.Configuration
{
    public class ExceleratorSettings : ConfigurationElement, INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Shared by every setter. It is raised after the bag is updated and on every assignment,
        /// even when the value is unchanged.
        /// </summary>
        protected void NotifyPropertyChanged(string info)
        {
            if ((PropertyChanged != null))
            {
                PropertyChanged(this, new PropertyChangedEventArgs(info));
            }
        }

        [Category("Display")]
        [Description("Determines the position of designer when it displays")]
        [ConfigurationProperty("DisplayDesigner")]
        public DisplayOptions DisplayDesigner
        {
            get
            {
                // DisplayDesigner has no DefaultValue in its attribute; the stored enum is
                // round-tripped through int to get the typed value.
                return (DisplayOptions)Conversions.ToInteger(this["DisplayDesigner"]);
            }
            set
            {
                this["DisplayDesigner"] = value;
                NotifyPropertyChanged("DisplayDesigner");
            }
        }

        [Category("Display")]
        [Description("Determines the position of validation when it displays")]
        [ConfigurationProperty("DisplayValidation")]
        public DisplayOptions DisplayValidation
        {
            get
            {
                return (DisplayOptions)Conversions.ToInteger(this["DisplayValidation"]);
            }
            set
            {
                this["DisplayValidation"] = value;
                NotifyPropertyChanged("DisplayValidation");
            }
        }

        [Category("Modules")]
        [Description("Indicate whether load modules on application start")]
        [ConfigurationProperty("LoadModulesOnDemand", DefaultValue = "true", IsRequired = false)]
        public bool LoadModulesOnDemand
        {
            // The default is given as the string "true", which the configuration system converts
            // to the property's bool type; Conversions.ToBoolean then turns the stored value into
            // a bool.
            get
            {
                return Conversions.ToBoolean(this["LoadModulesOnDemand"]);
            }
            set
            {
                this["LoadModulesOnDemand"] = value;
                NotifyPropertyChanged("LoadModulesOnDemand");
            }
        }

        [Category("Logging")]
        [Description("Indicate whether logging is enabled")]
        [ConfigurationProperty("EnableLogging", DefaultValue = "true", IsRequired = false)]
        public bool EnableLogging
        {
            get
            {
                return Conversions.ToBoolean(this["EnableLogging"]);
            }
            set
            {
                this["EnableLogging"] = value;
                NotifyPropertyChanged("EnableLogging");
            }
        }

        /// <summary>
        /// Browsable(false) hides it from a property grid, so it can only be changed in code or in
        /// the file; with no stored value it reads as 1.
        /// </summary>
        [Browsable(false)]
        [ConfigurationProperty("LicenceMethod", DefaultValue = "1", IsRequired = false)]
        public int LicenceMethod { get { return Conversions.ToInteger(this["LicenceMethod"]); } set { this["LicenceMethod"] = value; NotifyPropertyChanged("LicenceMethod"); } }

        /// <summary>
        /// Goes through the setters, so each of the six assignments raises its own PropertyChanged,
        /// while LicenceMethod stays as it was.
        /// </summary>
        public void CopyFrom(ExceleratorSettings source)
        {
            DisplayDesigner = source.DisplayDesigner;
            DisplayValidation = source.DisplayValidation;
            LoadModulesOnDemand = source.LoadModulesOnDemand;
            EnableLogging = source.EnableLogging;
            PluginPath = source.PluginPath;
            PrintingProcessPort = source.PrintingProcessPort;
        }

        /// <summary>
        /// Same six assignments as CopyFrom, taken from the DTO instead of another settings
        /// element, so each one also raises PropertyChanged.
        /// </summary>
        public void CopyFromDTO(ExceleratorSettingsDTO source)
        {
            DisplayDesigner = source.DisplayDesigner;
            DisplayValidation = source.DisplayValidation;
            LoadModulesOnDemand = source.LoadModulesOnDemand;
            EnableLogging = source.EnableLogging;
            PluginPath = source.PluginPath;
            PrintingProcessPort = source.PrintingProcessPort;
        }

        /// <summary>
        /// Snapshots the current values into a new DTO, and pairing it with CopyFromDTO restores
        /// the same six settings; for example, a port of 12000 read here comes back as 12000.
        /// </summary>
        public ExceleratorSettingsDTO CreateDTO()
        {
            return new ExceleratorSettingsDTO() { 
                DisplayDesigner = DisplayDesigner, DisplayValidation = DisplayValidation, LoadModulesOnDemand = LoadModulesOnDemand, 
                EnableLogging = EnableLogging, PluginPath = PluginPath, PrintingProcessPort = PrintingProcessPort
            };
        }
        
        /// <summary>
        /// Read with a direct cast, so the stored value must be a string or null.
        /// </summary>
        [Category("Plugin")]
        [Description("Enter plugin folder path")]
        [ConfigurationProperty("PluginPath", DefaultValue = "", IsRequired = false)]
        public string PluginPath { get { return (string)this["PluginPath"]; } set { this["PluginPath"] = value; NotifyPropertyChanged("PluginPath"); } }

        /// <summary>
        /// Converted with Convert.ToInt32 rather than the Conversions helper used elsewhere; when
        /// unset it reads as 11000.
        /// </summary>
        [Category("PrintingProcessPort")]
        [Description("Enter numeric port to be used by Printing process Socket")]
        [ConfigurationProperty("PrintingProcessPort", DefaultValue = 11000, IsRequired = false)]
        public int PrintingProcessPort { get { return Convert.ToInt32(this["PrintingProcessPort"]); } set { this["PrintingProcessPort"] = value; NotifyPropertyChanged("PrintingProcessPort"); } }
    }
}
