using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Interfaces;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.Configuration
{
    /// <summary>
    /// Base for per-application options: ApplicationName names the section in UserOptions.config,
    /// and only keys returned by OptionDefinitions are reported or kept by MergeApplicationKeys.
    /// </summary>
    public abstract class OptionsConfigServiceBase : IOptionsConfigurationService
    {
        protected const string FalseString = "False";
        protected const string TrueString = "True";

        /// <summary>
        /// Each instance gets its own Guid.
        /// </summary>
        private readonly object id = Guid.NewGuid();
        protected abstract string ApplicationName { get; }

        /// <summary>
        /// Override this to define your options.  The returned options are used to create the default exOptionList. If the option
        /// does not exist in the returned options list, then it will NOT be saved to the config file. 
        /// N.B. The key is named - and stored in Excel RangeNames - so You can add new options and still keep compatability with your existing spreadsheets.
        /// </summary>
        protected virtual OptionDefinitionList OptionDefinitions()
        {
	        var optionList = new OptionDefinitionList();
			// SupportPreviousRanges has a private setter and no assignment here, so it stays false
			// unless a subclass overrides it.
			if(SupportPreviousRanges)
				optionList.Add(new OptionDefinitionDTO { Key = "UseOldRangeFormat", Description = "Use old range format?" });

	        return optionList;
        }

        protected virtual bool SupportPreviousRanges { get; private set; }

        public OptionsConfigServiceBase()
        {
            
        }

        private ApplicationOptionsSection Options()
        {
            return CreateApplicationSection();
        }

        /// <summary>
        /// Gets The available options for the current application settings. If the option
        /// does not exist in the configuration file - its default value is used.
        /// N.B. The key is named - and stored in Excel RangeNames - so You can add new options and still keep compatability with your existing spreadsheets.
        /// </summary>
        public OptionDefinitionList GetAllOptions()
        {
            return MergeSavedSettingsIntoExOptions(CreateApplicationSection());
        }

        /// <summary>
        /// Keys missing from the section are added and existing ones overwritten; keys not in
        /// optionList are left untouched.
        /// </summary>
        public void SaveOptions(OptionDefinitionList optionList)
        {
            var applicationSection = CreateApplicationSection();

            var optionsConfigurationPersist = new OptionsConfigurationService<ApplicationOptionsSection>(ApplicationName);

            foreach (var option in optionList)
            {
                var appOption = applicationSection.Keys[option.Key];
                if (appOption == null)
                {
                    applicationSection.Keys.Add(new ApplicationElement() { Key = option.Key, KeyValue = option.KeyValue });
                }
                else
                {
                    appOption.KeyValue = option.KeyValue;
                }
            }

            optionsConfigurationPersist.SaveConfig(applicationSection);
           
        }

	    protected virtual ApplicationOptionsSection CreateApplicationSection()
        {

            var optionsConfigurationPersist = new OptionsConfigurationService<ApplicationOptionsSection>(ApplicationName);
            
            var applicationSection = optionsConfigurationPersist.GetConfig();

            return applicationSection;

        }

        /// <summary>
        /// A key saved in the file is marked Application scope, and a null saved value becomes an
        /// empty string; an unsaved key takes its DefaultValue.
        /// </summary>
        protected OptionDefinitionList MergeSavedSettingsIntoExOptions(ApplicationOptionsSection applicationSection)
        {
            var optionList = OptionDefinitions();
            foreach (var option in optionList)
            {
                var savedSetting = applicationSection.Keys[option.Key];
                if (savedSetting != null)
                {
	                option.Scope = OptionScopeEnum.Application;
	                option.KeyValue = savedSetting.KeyValue ?? string.Empty;
                }
                else
                {
                    option.KeyValue = option.DefaultValue;
                }
            }

            return optionList;
        }

        /// <summary>
        /// If the section already contains keys, for any key not defined in the Options List - it is removed.
        /// If the key already exists in the section - it is not changed and remains with its current value
        /// If the key does not exist in the section but is defined in the option list - it is created
        /// </summary>
        /// <param name="applicationSection"></param>
        protected virtual void MergeApplicationKeys(ApplicationOptionsSection applicationSection)
        {
            var optionList = OptionDefinitions();
            foreach (var option in optionList)
            {
                var keyInSection = applicationSection.Keys[option.Key];
                if (keyInSection == null)
                {
                    applicationSection.Keys.Add(new ApplicationElement() { Key = option.Key });
                }
                else
                {
                    keyInSection.Scope = OptionScopeEnum.Application;
                }
            }

            // Removals are collected first and applied after the loop, because removing while
            // enumerating the collection would invalidate the enumeration.
            var removeList = new List<ApplicationElement>();
            foreach (ApplicationElement item in applicationSection.Keys)
            {
                // Null keys compare as empty strings, so a null key and an empty key count as the
                // same.
                var count = (from p in optionList
                             where (p.Key ?? "") == (item.Key ?? "")
                             select p).Count();
                if (count == 0)
                {
                    removeList.Add(item);
                }
            }

            foreach (var s in removeList)
            {
                applicationSection.Keys.Remove(s);
            }


        }

        public FileSaveOptionsDTO GetFileSaveOptions()
        {
            var saveFileOption = Options().SaveToFileOption;
            // The fifth argument is always passed as an empty string.
            var fso = new FileSaveOptionsDTO(saveFileOption.IsSaveToFile, saveFileOption.IsPromptOnSave, saveFileOption.FilePath, saveFileOption.FileFormat, "", saveFileOption.FileSaveFormat);
            return fso;
        }

        /// <summary>
        /// Gets the boolean value of the given key option name.
        /// If option key with the given name is not found, an exception is thrown.
        /// If the key option value is empty (""), False is returned.
        /// Otherwise TRUE (case insensitive) or "Y" is a true value. All else is false.
        /// </summary>
        /// <param name="key">Key option name</param>
        /// <returns>Boolean</returns>
        /// <exception cref="Exception">Option Key Not Found</exception>
        public bool GetBooleanValue(string key)
        {
            // Every lookup reloads the configuration file through GetAllOptions, so looking up
            // many keys means many reads.
            var option = GetAllOptions().FirstOrDefault(x => x.Key == key);
            if (option == null)
            {
                throw new Exception("Option " + key + " not found");
            }
            var val = option.KeyValue;
            // Blank returns false even in the defaultVal overload; defaultVal is used only when
            // the key is absent. Example: " y " trims and upper-cases to "Y", which counts as
            // true.
            if (string.IsNullOrWhiteSpace(val))
            { return false; }
            else
            {
                val = val.Trim().ToUpper();
                return val == "TRUE" || val == "Y";
            }
        }

        /// <summary>
        /// Gets the boolean value of the given key option name.
        /// If option key with the given name is not found, the given default value is returned.
        /// If the key option value is empty (""), False is returned.
        /// Otherwise TRUE (case insensitive) or "Y" is a true value. All else is false.
        /// </summary>
        /// <param name="key">Key option name</param>
        /// <returns>Boolean</returns>
        public bool GetBooleanValue(string key, bool defaultVal)
        {
            var option = GetAllOptions().FirstOrDefault(x => x.Key == key);
            if (option == null)
            {
                return defaultVal;
            }
            var val = option.KeyValue;
            if (string.IsNullOrWhiteSpace(val))
            { return false; }
            else
            {
                val = val.Trim().ToUpper();
                return val == "TRUE" || val == "Y";
            }
        }


        /// <summary>
        /// Gets the double value of the given key option name.
        /// </summary>
        /// <param name="key">Key option name</param>
        /// <returns>Double</returns>
        public double GetDoubleValue(string key)
        {
            var option = GetAllOptions().FirstOrDefault(x => x.Key == key);
            if (option == null)
            {
                throw new Exception("Option " + key + " not found");
            }
            var val = option.KeyValue;
            // A non-numeric or empty value gives 0, not defaultVal.
            if (Information.IsNumeric(val))
            {
                return Conversions.ToDouble(val);
            }
            else
            {
                return 0;
            }
        }

        public double GetDoubleValue(string key, double defaultVal)
        {
            var option = GetAllOptions().FirstOrDefault(x => x.Key == key);
            if (option == null)
            {
                return defaultVal;
            }
            var val = option.KeyValue;
            if (Information.IsNumeric(val))
            {
                return Conversions.ToDouble(val);
            }
            else
            {
                return 0;
            }
        }


        /// <summary>
        /// Gets the integer value of the given key option name.
        /// </summary>
        /// <param name="key">Key option name</param>
        /// <returns>Integer</returns>
        public int GetIntegerValue(string key)
        {
            var option = GetAllOptions().FirstOrDefault(x => x.Key == key);
            if (option == null)
            {
                throw new Exception("Option " + key + " not found");
            }
            var val = option.KeyValue;
            if (Information.IsNumeric(val))
            {
                // Conversions.ToInteger rounds a fractional string, and too large a number
                // overflows and throws.
                return Conversions.ToInteger(val);
            }
            else
            {
                return 0;
            }
        }

        public int GetIntegerValue(string key, int defaultVal)
        {
            var option = GetAllOptions().FirstOrDefault(x => x.Key == key);
            if (option == null)
            {
                return defaultVal;
            }
            var val = option.KeyValue;
            if (Information.IsNumeric(val))
            {
                return Conversions.ToInteger(val);
            }
            else
            {
                return 0;
            }
        }


        /// <summary>
        /// Gets the string value of the given key option name.
        /// </summary>
        /// <param name="key">Key option name</param>
        /// <returns>String</returns>
        public string GetStringValue(string key)
        {
            var option = GetAllOptions().FirstOrDefault(x => x.Key == key);
            if (option == null)
            {
                throw new Exception("Option " + key + " not found");
            }

            return option.KeyValue?? string.Empty;
          
        }

        public string GetStringValue(string key, string defaultVal)
        {
            var option = GetAllOptions().FirstOrDefault(x => x.Key == key);
            if (option == null)
            {
                return defaultVal;
            }

            return option.KeyValue ?? string.Empty;
        }


        /// <summary>
        /// Gets the enum value of the given key option name and enum type T.
        /// </summary>
        /// <typeparam name="T">The Enum type to return - IsEnum must be set to TRUE</typeparam>
        /// <param name="key">Key option name</param>
        /// <returns>T</returns>
        public T GetEnumValue<T>(string key) where T : struct
        {
            var option = GetAllOptions().FirstOrDefault(x => x.Key == key);
            if (option == null)
            {
                throw new Exception("Option " + key + " not found");
            }
            else
            {
				var val = option.KeyValue;
                if (!string.IsNullOrEmpty(val))
                {
                    T itemType;
                    // Parsing ignores case; TryParse also accepts numeric text, so "7" succeeds
                    // even when 7 is not a named member.
                    if (Enum.TryParse<T>(val, true, out itemType))
                    {
                        return itemType;
                    }
                    else
                    {
                        throw new Exception(string.Format("Value {0} is not correct for {1} Enum type {2}. Pls Save options and try again.", val, key, typeof(T)));
                    }
                }
                else
                {
                    throw new Exception("No Value found for key " + key + ". Pls Save options and try again.");
                }
            }
        }

        /// <summary>
        /// Gets the enum value of the given key option name and enum type T.
        /// </summary>
        /// <typeparam name="T">The Enum type to return - IsEnum must be set to TRUE</typeparam>
        /// <param name="key">Key option name</param>
        /// <returns>T</returns>
        public T GetEnumValue<T>(string key, T defaultVal) where T : struct
        {
            var option = GetAllOptions().FirstOrDefault(x => x.Key == key);
            if (option == null)
            {
                return defaultVal;
            }
            else
            {
                var val = option.KeyValue;
                // In this overload an empty value falls back to defaultVal, but text that does not
                // parse still throws.
                if (!string.IsNullOrEmpty(val))
                {
                    T itemType;
                    if (Enum.TryParse<T>(val, true, out itemType))
                    {
                        return itemType;
                    }
                    else
                    {
                        throw new Exception(string.Format("Value {0} is not correct for {1} Enum type {2}. Pls Save options and try again.", val, key, typeof(T)));
                    }
                }
                else
                {
                    return defaultVal;
                }
            }
        }

        public void SaveFileSaveOptions(FileSaveOptionsDTO fsOptDTO)
        {
            var optionsConfigurationPersist = new OptionsConfigurationService<ApplicationOptionsSection>(ApplicationName);
            // Only the SaveToFile element is changed on the loaded section; the other keys are
            // saved back as they were read.
            var config = optionsConfigurationPersist.GetConfig();
            var section = config.SaveToFileOption;
            {
                section.IsSaveToFile = fsOptDTO.IsSaveToFile;
                section.IsPromptOnSave = fsOptDTO.IsPromptOnSave;
                section.FileFormat = fsOptDTO.FileNameFormat;
                section.FilePath = fsOptDTO.FilePath;
                section.FileSaveFormat = fsOptDTO.FileSaveFormat;
            };
            optionsConfigurationPersist.SaveConfig(config);
        }

        
    }

    /// <summary>
    /// Reads and writes section T named by the constructor's sectionName in UserOptions.config
    /// under the roaming user map.
    /// </summary>
    public class OptionsConfigurationService<T> : ExBaseConfiguration<T>, IUserExtendedConfigService<T> where T : System.Configuration.ConfigurationSection, ICopyFromAble<T>, new()
    {
        private string _sectionName;

        private static readonly ILog logger = LogManager.GetLogger("Logger");

        public OptionsConfigurationService(string sectionName)
        {
            _sectionName = sectionName;
        }

        protected void DebugLog(string msg)
        {
          logger?.Debug(msg);
        }

        protected override string ConfigFileName
        {
            get { return "UserOptions.config"; }
        }

        public T GetConfig()
        {
            return GetSettings(delegate(T section)
                {
                    
                });
        }

        public List<T> GetConfigurations()
        {
            DebugLog("OptionsConfigurationsService: Getting configuration for " + UserConfigFileMap().RoamingUserConfigFilename);
            var configuration = ConfigurationManager.OpenMappedExeConfiguration(UserConfigFileMap(),ConfigurationUserLevel.PerUserRoaming);
            List<T> sections = new List<T>();
            // _sectionName is restored in finally so the service's own section name survives both
            // loops.
            var originalSection = _sectionName;
            try
            {
                foreach (ConfigurationSection section in configuration.Sections)
                {
                    try
                    {
                        // Sections that are not of type T make the cast throw and are skipped
                        // silently; null sections are skipped too.
                        var val = (T)configuration.GetSection(section.SectionInformation.Name);
                        if (val != null)
                        {
                            sections.Add(val);
                        }
                    }
                    catch (Exception)
                    {
                        //not a valid optionsconfig section
                    }
                }
                return sections;
            }
            finally
            {
                _sectionName = originalSection;
            }
        }

        public List<T> GetConfigurations(List<string> applications)
        {

            var configuration = ConfigurationManager.OpenMappedExeConfiguration(UserConfigFileMap(), ConfigurationUserLevel.PerUserRoaming);
            List<T> sections = new List<T>();
            var originalSection = _sectionName;
            try
            {
                foreach (string section in applications)
                {
                    try
                    {
                        var val = (T)configuration.GetSection(section);
                        if (val != null)
                        {
                            sections.Add(val);
                        }
                        else
                        {
                            // A requested section missing from the file is loaded through a new
                            // service with that name, so the list holds its defaults.
                            var optionsConfig = new OptionsConfigurationService<T>(section);
                            sections.Add(optionsConfig.GetConfig());
                        }
                    }
                    catch (Exception)
                    {
                        //not a valid optionsconfig section
                    }
                }
                return sections;
            }
            finally
            {
                _sectionName = originalSection;
            }
        }

        public void SaveConfig(T settings)
        {
            SaveSettings(delegate (T currentSection)
            {
                currentSection.CopyFrom(settings);
            });
        }

        protected override string SectionName
        {
            get { return _sectionName; }
        }

        /// <summary>
        /// Creates an OptionsConfigurationService based in the Section Name 
        /// </summary>
        public OptionsConfigurationService()
        {
            // Without a name argument, the section is named after the type T.
            _sectionName = typeof(T).Name;
        }
    }
}
