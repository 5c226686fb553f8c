/*
 * A configuration section with one optional child element, SpreadsheetIOConfiguration, which is
 * read and written through the section's property bag under that same name.
 * SpreadsheetIOConfigurationPersist stores the section under the name SpreadsheetIOSettings.
 */
using System.Configuration;

namespace Prilelia.Excelerator.Configuration
{
    using Excelerator.Designer;

    /// <summary>
    /// Provide configuration section for spreadsheet i/o.
    /// </summary>
    public class SpreadsheetIOConfigSection : ConfigurationSection
    {
        [ConfigurationProperty("SpreadsheetIOConfiguration", IsRequired = false)]
        public SpreadsheetIOConfiguration SpreadsheetIOConfiguration
        {
            get
            {
                return (SpreadsheetIOConfiguration)this["SpreadsheetIOConfiguration"];
            }
            set
            {
                this["SpreadsheetIOConfiguration"] = value;
            }
        }
    }
}
