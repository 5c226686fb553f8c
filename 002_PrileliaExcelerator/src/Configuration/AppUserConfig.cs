/*
 * Loads and saves one configuration section of type T through a caller-supplied file map, under a
 * section name that defaults to T's class name. GetConfig opens the mapped files and returns the
 * stored section; on first use it creates a default section, saves it and refreshes the cached
 * copy. SaveConfig reopens the files, copies the given settings into the stored section through
 * CopyFrom, and writes them back.
 */
using System;
using System.Configuration;

namespace Prilelia.Excelerator.Configuration
{
    public class AppUserConfig<T> : IUserConfigService<T>
        where T : ConfigurationSection, ICopyFromAble<T>, new()
    {
        /// <summary>
        /// Both GetConfig and SaveConfig dereference this without a check, so it must be assigned
        /// before either is called.
        /// </summary>
        public IConfigurationFileMapProvider ConfigurationFileMapProvider
        { get; set; }

        private string _sectionName;

        /// <summary>
        /// Only GetConfig uses this level and subclasses may change it; SaveConfig always opens at
        /// PerUserRoamingAndLocal.
        /// </summary>
        protected virtual ConfigurationUserLevel ConfigurationUserLevel { get => ConfigurationUserLevel.PerUserRoamingAndLocal; }

        /// <summary>
        /// With no name given, a section class named MySection is stored under "MySection".
        /// </summary>
        public AppUserConfig() : this(typeof(T).Name)
        {

        }

        public AppUserConfig(string sectionName)
        {
            _sectionName = sectionName;
        }

        public T GetConfig()
        {
            System.Configuration.Configuration config = ConfigurationManager.OpenMappedExeConfiguration(this.ConfigurationFileMapProvider.GetConfigFileMap(), this.ConfigurationUserLevel);
            T section;
            section = ((T)config.GetSection(SectionName));
            if (section == null)
            {
                //Create new config - set defaults
                section = new T();

                //Open to all first level users
                section.SectionInformation.AllowExeDefinition = ConfigurationAllowExeDefinition.MachineToLocalUser;
                section.SectionInformation.AllowOverride = true;

                // The section is added and saved only when the opened files lack it, so the first
                // GetConfig writes a default-constructed section to disk.
                config.Sections.Add(SectionName, section);

                config.Save();

                ConfigurationManager.RefreshSection(SectionName);
            }

            return section;
        }

        /// <summary>
        /// Save settings to config file.
        /// </summary>
        public void SaveConfig(T settings)
        {
            // The section must already exist in the files opened at this level, for example from
            // an earlier GetConfig; otherwise section is null and CopyFrom throws.
            System.Configuration.Configuration config = ConfigurationManager.OpenMappedExeConfiguration(this.ConfigurationFileMapProvider.GetConfigFileMap(), ConfigurationUserLevel.PerUserRoamingAndLocal);
            var section = (T)config.GetSection(SectionName);
            section.CopyFrom(settings);

            //Cleanup section type string to be version independant
            Type type = section.GetType();
            // For example, the type becomes "Ns.MySection,MyAssembly" with no Version, Culture or
            // PublicKeyToken parts.
            section.SectionInformation.Type = type.FullName + "," + type.Assembly.GetName().Name;
            config.Save();

            ConfigurationManager.RefreshSection(SectionName);
        }

        /// <summary>
        /// Get section name or class type.
        /// </summary>
        protected string SectionName
        {
            get
            {
                return this._sectionName;
            }
        }
    }
}
