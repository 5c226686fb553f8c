/*
 * Reads and writes four groups of user settings: general settings, designer cell-format
 * attributes, the module definition load path, and spreadsheet IO options. Each group goes through
 * its own persist object, created on first use. Get methods pass GetSettings a delegate that fills
 * a section with default values. Save methods first build a plain settings object, then pass
 * SaveSettings a delegate that copies it into the section. The configuration section and element
 * classes these persist objects work on are also defined here, each mapping properties to named
 * configuration attributes.
 */
using System;
using Prilelia.Excelerator.Designer;
using Prilelia.Excelerator.Types.Configuration;

using Prilelia.Excelerator.Types.Interfaces;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.Configuration
{
    /// <summary>
    /// Stores The User Configuration Settings and provides a facade for acccessing the configuration store.
    /// </summary>
    public class ExConfiguration : IExConfiguration, ISpreadsheetIOConfigurationProvider
    {
        /// <summary>
        /// These fields stay null until the matching private property is first read; always go
        /// through the properties.
        /// </summary>
        private SettingsConfigurationPersist _settingsConfigurationPersist;
        private DesignerConfigurationPersist _designerConfigurationPersist;
	    private ApplicationConfigurationPersist _applicationConfigurationPersist;
        private SpreadsheetIOConfigurationPersist _spreadsheetIOConfiguration;

        /// <summary>
        /// Creates the persist object on first access and reuses it afterwards. The other three
        /// properties follow the same pattern.
        /// </summary>
        private SettingsConfigurationPersist SettingsConfigurationPersist
        {
            get
            {
                if (_settingsConfigurationPersist == null)
                {
                    _settingsConfigurationPersist = new SettingsConfigurationPersist();
                }
                return _settingsConfigurationPersist;
            }
        }

        private DesignerConfigurationPersist DesignerConfigurationPersist
        {
            get
            {
                if (_designerConfigurationPersist == null)
                {
                    _designerConfigurationPersist = new DesignerConfigurationPersist();
                }
                return _designerConfigurationPersist;
            }
        }

        private ApplicationConfigurationPersist ApplicationConfigurationPersist
        {
            get
            {
	            if (_applicationConfigurationPersist == null)
	            {
		            _applicationConfigurationPersist = new ApplicationConfigurationPersist();
	            }
	            return _applicationConfigurationPersist;
            }
        }

	    private SpreadsheetIOConfigurationPersist SpreadsheetIOConfigurationPersist
	    {
		    get
		    {
			    if (_spreadsheetIOConfiguration == null)
			    {
				    _spreadsheetIOConfiguration = new SpreadsheetIOConfigurationPersist();
			    }
			    return _spreadsheetIOConfiguration;
		    }
	    }

	    public System.Configuration.ExeConfigurationFileMap UserConfigFileMap2()
        {
            return null;
        }

        /// <summary>
        /// The default delegate sets DisplayDesigner to DoNotDisplay. The result is converted to a
        /// DTO, so callers get a copy rather than the configuration element.
        /// </summary>
        public ExceleratorSettingsDTO GetExceleratorSettings()
        {
            return SettingsConfigurationPersist
                .GetSettings(delegate (SettingsSection section) 
                    {
                        section.ExceleratorSettings = new ExceleratorSettings()
                        {
                            DisplayDesigner = DisplayOptions.DoNotDisplay
                        };
                    })
                .ExceleratorSettings.CreateDTO();

        }

        public void SaveExceleratorSettings(ExceleratorSettingsDTO exSettingsDTO)
        {
            // The DTO is copied into a new ExceleratorSettings first, so the save delegate only
            // has to call CopyFrom on the section's element.
            var exSettings = new ExceleratorSettings();
            exSettings.CopyFromDTO(exSettingsDTO);
            SettingsConfigurationPersist.SaveSettings(delegate (SettingsSection section) { section.ExceleratorSettings.CopyFrom(exSettings); });
        }

        public ExtendedRangeAttributesDTO GetDesignerSettings()
        {
            // The default delegate sets every attribute to true except DoNotAddBoxLinesIfColoured,
            // which is false.
            var exAttr = DesignerConfigurationPersist
                         .GetSettings(delegate (DesignerSection designerSec)
                         {
                                   designerSec.CellFormatExtendedAttributes = new ExtendedRangeAttributes
                            {
                                AddCellFormat = true,
                                AddColumnHeadings = true,
                                AddHeadingsBorder = true,
                                AddLineAtBottomOfRange = true,
                                AddToolTips = true,
                                AddValidation = true,
                                BoldRangeHeadings = true,
                                WrapHeaderText = true,
                                DoNotAddBoxLinesIfColoured = false
                            };
                                   

                         })
                .CellFormatExtendedAttributes;

            // Copying into a new DTO keeps callers from holding the configuration element itself.
            var exAttrDTO = new ExtendedRangeAttributesDTO();

            exAttr.CopyToDTO(exAttrDTO);
            return exAttrDTO;
        }

        public void SaveDesignerSettings(ExtendedRangeAttributesDTO exRangeAttributesDTO)
        {
            var exAttr = new ExtendedRangeAttributes();
            exAttr.CopyFromDTO(exRangeAttributesDTO);
            DesignerConfigurationPersist.SaveSettings(delegate(DesignerSection section)
                                                          {
                                                              section.CellFormatExtendedAttributes.CopyFrom(exAttr);
                                                          });
        }

	    /// <summary>
	    /// The delegate sets nothing, so with no stored value the path falls back to the
	    /// empty-string default declared on ApplicationSection.
	    /// </summary>
	    public string GetModuleDefinitionLoadPath()
	    {
		    return ApplicationConfigurationPersist
				    .GetSettings(delegate(ApplicationSection appSection) { }).ModuleDefinitionLoadPath;
	    }

	    public void SaveApplicationSettings(ExtendedRangeAttributesDTO exRangeAttributes)
	    {
		    ApplicationConfigurationPersist.SaveSettings(delegate(ApplicationSection appSection)
		    {
		    });
	    }

	    /// <summary>
	    /// Writes the module definition load path of the given section, as GetModuleDefinitionLoadPath
	    /// reads it.
	    /// </summary>
	    public void SaveApplicationSettings(ApplicationSection applicationSection)
	    {
		    // Only ModuleDefinitionLoadPath is copied from the given section into the one being
		    // saved.
		    ApplicationConfigurationPersist.SaveSettings(delegate(ApplicationSection appSection)
		    {
			    appSection.ModuleDefinitionLoadPath = applicationSection.ModuleDefinitionLoadPath;
		    });
	    }


	    public ISpreadsheetIOConfiguration GetSpreadsheetIOSettings()
	    {
		    // The default delegate sets ValidateLengthOnLoad to true. Unlike the designer
		    // settings, the section's own SpreadsheetIOConfiguration object is returned, not a DTO
		    // copy.
		    return SpreadsheetIOConfigurationPersist
				    .GetSettings(delegate (SpreadsheetIOConfigSection spreadSec)
				    {
					    spreadSec.SpreadsheetIOConfiguration = new SpreadsheetIOConfiguration()
					    {
						    ValidateLengthOnLoad = true
					    };


				    })
				    .SpreadsheetIOConfiguration;
	    }
	    public void SaveSpreadsheetIOSettings(ISpreadsheetIOConfiguration exRangeAttributes)
	    {
		    SpreadsheetIOConfigurationPersist.SaveSettings(delegate(SpreadsheetIOConfigSection spreadSec)
		    {
			    // CopyFrom takes the interface, so any ISpreadsheetIOConfiguration implementation
			    // can be saved.
			    spreadSec.SpreadsheetIOConfiguration.CopyFrom(exRangeAttributes);
		    });
	    }
    }


	/// <summary>
	/// Holds a single string attribute, ModuleDefinitionLoadPath, whose default is an empty string.
	/// </summary>
	public class ApplicationSection : System.Configuration.ConfigurationSection
	{ 
	    [System.Configuration.ConfigurationProperty("ModuleDefinitionLoadPath", DefaultValue = @"")]
	    public string ModuleDefinitionLoadPath
	    {
		    // Conversions.ToString turns the stored attribute object into a string.
		    get => Conversions.ToString(this["ModuleDefinitionLoadPath"]);
		    set => this["ModuleDefinitionLoadPath"] = value;
	    }
	}

	/// <summary>
	/// Wraps one ExceleratorSettings element stored under the attribute name ExceleratorSettings.
	/// </summary>
	public class SettingsSection : System.Configuration.ConfigurationSection
    {
        [System.Configuration.ConfigurationProperty("ExceleratorSettings")]
        public ExceleratorSettings ExceleratorSettings
        {
            get { return (ExceleratorSettings)this["ExceleratorSettings"]; }
            set { this["ExceleratorSettings"] = value; }
        }
    }

    /// <summary>
    /// Wraps one ExtendedRangeAttributes element stored under the name
    /// CellFormatExtendedAttributes.
    /// </summary>
    public class DesignerSection : System.Configuration.ConfigurationSection
    {
        [System.Configuration.ConfigurationProperty("CellFormatExtendedAttributes")]
        public ExtendedRangeAttributes CellFormatExtendedAttributes
        {
            get { return (ExtendedRangeAttributes)this["CellFormatExtendedAttributes"]; }
            set { this["CellFormatExtendedAttributes"] = value; }
        }
    }

    /// <summary>
    /// Configuration element describing whether and how a workbook is saved to a file. Each
    /// property is stored under an attribute name that differs from the property name, for example
    /// IsSaveToFile under SaveToFile.
    /// </summary>
    public class FileSaveElement : System.Configuration.ConfigurationElement
	{
        /// <summary>
        /// Whether each Excelerator function call will save Excel to file
        /// </summary>
        [System.Configuration.ConfigurationProperty("SaveToFile", IsRequired = true)]
        public bool IsSaveToFile
        {
            // Conversions.ToBoolean converts the stored attribute object to a bool.
            get { return Conversions.ToBoolean(this["SaveToFile"]); }
            set { this["SaveToFile"] = value; }
        }

        /// <summary>
        /// Whether each Excelerator function call will prompt the user before saving Excel to file
        /// </summary>
        [System.Configuration.ConfigurationProperty("Prompt", IsRequired = false)]
        public bool IsPromptOnSave
        {
            get { return Conversions.ToBoolean(this["Prompt"]); }
            set { this["Prompt"] = value; }
        }

        /// <summary>
        /// The default file path to be used when saving the Excel spreadsheet to file
        /// </summary>
        [System.Configuration.ConfigurationProperty("FilePath", IsRequired = false)]
        public string FilePath
        {
            get { return Conversions.ToString(this["FilePath"]); }
            set { this["FilePath"] = value; }
        }

        /// <summary>
        /// The default file name format to be used when saving the Excel spreadsheet to file calling the Excelerator function.
        ///  E.g. blank implies Workbook file name, *SN implies Sheet Name, *WR implies WorkbookRange name  
        /// </summary>
        [System.Configuration.ConfigurationProperty("FileFormat", IsRequired = false)]
        public string FileFormat
        {
            get { return Conversions.ToString(this["FileFormat"]); }
            set { this["FileFormat"] = value; }
        }

        /// <summary>
        /// The file save format to be used when saving the Excel spreadsheet to file calling the Excelerator function.
        /// </summary>
        [System.Configuration.ConfigurationProperty("FileSaveFormat", IsRequired = false)]
        public EnumFileSaveFormat FileSaveFormat
        {
            get
            {
                EnumFileSaveFormat result;
                // The value is stored as text and parsed back, matching case. For example, a
                // stored "Xlsx" gives EnumFileSaveFormat.Xlsx, and unrecognised text also falls
                // through to Xlsx.
                if (Enum.TryParse(this["FileSaveFormat"].ToString(), out result))
                {
                    return result;
                }
                return EnumFileSaveFormat.Xlsx;
            }
            // Stored as the enum member's name, which is the form the getter's TryParse reads
            // back.
            set { this["FileSaveFormat"] = value.ToString(); }
        }

    }
}
