/*
 * Reads and writes one configuration section in per-user config files, choosing between the
 * roaming file alone and the roaming plus local files. GetSettings and SaveSettings first try the
 * level from GetConfigLocation. If the roaming level fails, they retry at the local level and
 * write a flag file, and the flag's presence makes later lookups choose the local level. Reading
 * also recovers from ConfigurationErrorsException by stripping version details from the section
 * type attributes in both user files and trying once more. Subclasses supply the paths and the
 * section name.
 */
using Prilelia.Excelerator.Types.Exceptions;
using System;
using System.Configuration;
using System.IO;
using System.Xml.Linq;

namespace Prilelia.Excelerator.Configuration
{
    using System.Linq;

    /// <summary>
    /// Provide base methods for configuration section.
    /// </summary>
    public abstract class ConfigurationBase<TSection> where TSection : ConfigurationSection, new()
    {
        /// <summary>
        /// Gets or sets a value indicating whether to force use local profile. An external flag can set this.
        /// </summary>
        private bool _forceUseLocalConfig;

        private const string LocalProfileFlagSetting = "UseLocalProfile";

        /// <summary>
        /// This field is static in a generic class, so one map is shared by every instance with the
        /// same TSection; it is built from the paths of whichever instance first calls
        /// UserConfigFileMap.
        /// </summary>
        private static ExeConfigurationFileMap _exeConfigurationFileMap;

        /// <summary>
        /// GetSettings returns this when it is non-null, and SaveSettings clears it.
        /// </summary>
        private TSection _settings;

        /// <summary>
        /// Provide user config base path.
        /// </summary>
        protected abstract string UserConfigBasePath { get; }

        /// <summary>
        /// Provide user config path.
        /// </summary>
        protected abstract string UserConfigPath { get; }

        /// <summary>
        /// Provide roaming option path.
        /// </summary>
        protected abstract string RoamingOptionPath { get; }

        protected abstract string SectionName { get;  }

        /// <summary>
        /// With no flag file, this returns PerUserRoaming and checks the disk again on the next
        /// call. Once the flag file exists, the field is set and later calls return
        /// PerUserRoamingAndLocal without touching the disk. Nothing in this class resets the
        /// field.
        /// </summary>
        protected virtual ConfigurationUserLevel GetConfigLocation()
        {
            if (this._forceUseLocalConfig)
                return ConfigurationUserLevel.PerUserRoamingAndLocal;
            
            if (this.GetUseLocalFlag())
                this._forceUseLocalConfig = true;

            return this._forceUseLocalConfig ? ConfigurationUserLevel.PerUserRoamingAndLocal : ConfigurationUserLevel.PerUserRoaming;
        }

        /// <summary>
        /// Determine whether to use local profile.
        /// </summary>
        protected bool GetUseLocalFlag()
        {
            // Any error while checking is treated as no flag. The path is plain concatenation, so
            // UserConfigBasePath must end with a separator.
            try
            {
                return System.IO.File.Exists(this.UserConfigBasePath + "UseLocalProfileFlag");
            }
            catch (Exception)
            {
            }

            return false;
        }

        /// <summary>
        /// Set whether to use local profile.
        /// </summary>
        protected void SetUseLocalFlag(string reason)
        {
            // The file is opened in append mode, so each fallback adds one line with the failure
            // message; only the file's existence is read back.
            StreamWriter streamWriter = new Microsoft.VisualBasic.Devices.Computer().FileSystem.OpenTextFileWriter(this.UserConfigBasePath + "UseLocalProfileFlag", true);

            streamWriter.WriteLine(reason);
            streamWriter.Close();
        }

        /// <summary>
        /// Provide exe config file name.
        /// </summary>
        protected virtual string ExeConfigFileName
        {
            get
            {
                return AppDomain.CurrentDomain.BaseDirectory + "\\Excelerator.config";
            }
        }

        /// <summary>
        /// Provide exe configuration file map.
        /// </summary>
        protected virtual ExeConfigurationFileMap UserConfigFileMap()
        {
            // The map is created lazily, and later calls return the same map even if the path
            // properties would now give different values.
            if (_exeConfigurationFileMap == null)
            {
                _exeConfigurationFileMap = new ExeConfigurationFileMap();
                var exeConfigurationFileMap = _exeConfigurationFileMap;

                exeConfigurationFileMap.LocalUserConfigFilename = this.UserConfigPath;
                exeConfigurationFileMap.RoamingUserConfigFilename = this.RoamingOptionPath;
                exeConfigurationFileMap.ExeConfigFilename = ExeConfigFileName;

            }

            return _exeConfigurationFileMap;
        }

        /// <summary>
        /// Get settings from configuration.
        /// </summary>
        public virtual TSection GetSettings(Action<TSection> setDefaults)
        {
            if (_settings != null)
                return _settings;

            ConfigurationUserLevel configLocation = this.GetConfigLocation();

            TSection retVal;

            try
            {
                retVal = this.InternalGetSettings(setDefaults, configLocation);
            }
            catch (Exception e)
            {
                // Only a roaming-level failure gets a local retry. The flag is written after the
                // retry succeeds, so if the retry throws, that exception propagates and no flag is
                // written. A failure at the local level is wrapped in
                // ExceleratorConfigSaveException, even when it came from reading.
                if (configLocation == ConfigurationUserLevel.PerUserRoaming)
                {
                    retVal = InternalGetSettings(setDefaults, ConfigurationUserLevel.PerUserRoamingAndLocal);
                    this._forceUseLocalConfig = true;
                    this.SetUseLocalFlag(e.Message);
                }
                else
                {
                    throw new ExceleratorConfigSaveException(e);
                }
            }

            return retVal;
        }

        /// <summary>
        /// Internal implementation to get settings for a configuration.
        /// </summary>
        protected virtual TSection InternalGetSettings(Action<TSection> setDefaults, ConfigurationUserLevel location)
        {
            try
            {
                return this.TryReadingConfig(setDefaults, location);
            }
            catch (ConfigurationErrorsException)
            {
                // Both user-level files are rewritten, not only the one for location, before a
                // single retry; a second failure propagates.
                this.UpdateConfigFileToRemoveVersion(ConfigurationManager.OpenMappedExeConfiguration(this.UserConfigFileMap(), ConfigurationUserLevel.PerUserRoaming).FilePath);
                this.UpdateConfigFileToRemoveVersion(ConfigurationManager.OpenMappedExeConfiguration(this.UserConfigFileMap(), ConfigurationUserLevel.PerUserRoamingAndLocal).FilePath);
                return this.TryReadingConfig(setDefaults, location);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Update configuration file to remove version.
        /// </summary>
        private void UpdateConfigFileToRemoveVersion(string configPath)
        {
            if (!File.Exists(configPath))
                return;

            var doc = XDocument.Load(configPath);

            var descendants = doc.Descendants("section").ToList();

            foreach (var desc in descendants)
            {
                desc.Attribute("type").Value = string.Join(",", desc.Attribute("type").Value.Split(',').Take(2));
            }

            doc.Save(configPath);
        }

        private TSection TryReadingConfig(Action<TSection> setDefaults, ConfigurationUserLevel location)
        {
            var config = ConfigurationManager.OpenMappedExeConfiguration(this.UserConfigFileMap(), location);

            TSection section;

            section = ((TSection)(object)config.GetSection(this.SectionName));
            // A missing section is created, filled by setDefaults, saved and refreshed, so the
            // next read finds it on disk; setDefaults must be non-null whenever the section may be
            // absent.
            if (section == null)
            {
                //Create new config - set defaults
                section = new TSection();

                //Open to all first level users
                section.SectionInformation.AllowExeDefinition = ConfigurationAllowExeDefinition.MachineToLocalUser;

                setDefaults(section);
                // MachineToLocalUser, set above, lets the section be defined in the user-level
                // files, which the default setting does not allow.
                config.Sections.Add(this.SectionName, section);
                try
                {
                    config.Save();
                }
                catch (Exception e)
                {
                    // GetSettings sees this wrapped exception like any other and may answer it
                    // with a local retry.
                    throw new ExceleratorConfigSaveException(e);
                }
                // Drops the cached copy so that ConfigurationManager reads the section from disk
                // again.
                ConfigurationManager.RefreshSection(this.SectionName);
            }

            return section;
        }

        /// <summary>
        /// Save setting to configuration.
        /// </summary>
        public virtual void SaveSettings(Action<TSection> setValues)
        {
            // Cleared first so that a following GetSettings does not return settings held from
            // before this save.
            this._settings = null;
            ConfigurationUserLevel location = this.GetConfigLocation();

            try
            {
                this.InternalSaveSettings(setValues, location);
            }
            catch (Exception e)
            {
                // This is the same fallback as in GetSettings, but a failure at the local level is
                // rethrown unchanged.
                if (location == ConfigurationUserLevel.PerUserRoaming)
                {
                    this.InternalSaveSettings(setValues, ConfigurationUserLevel.PerUserRoamingAndLocal);
                    this._forceUseLocalConfig = true;
                    this.SetUseLocalFlag(e.Message);
                }
                else
                    throw;
            }
        }

        private void InternalSaveSettings(Action<TSection> setValues, ConfigurationUserLevel location)
        {
            var config = ConfigurationManager.OpenMappedExeConfiguration(this.UserConfigFileMap(), location);
            // The section must already exist at this level, as it does after GetSettings;
            // otherwise setValues receives null.
            var section = (TSection)(object)config.GetSection(SectionName);
            setValues(section);
            var type = section.GetType();
            // The type becomes the full name plus the assembly's simple name, with the version
            // details dropped, so the saved file still loads after the assembly version changes.
            section.SectionInformation.Type = type.FullName + "," + type.Assembly.GetName().Name;

            try
            {
                config.Save();
            }
            catch (Exception e)
            {
                throw new ExceleratorConfigSaveException(e);
            }

            ConfigurationManager.RefreshSection(this.SectionName);
        }
    }
}
