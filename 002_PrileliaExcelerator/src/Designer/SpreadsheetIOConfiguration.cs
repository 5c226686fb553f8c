/*
 * Configuration element for spreadsheet input and output with a single switch,
 * ValidateLengthOnLoad, which is kept in the base property bag and defaults to true.
 */
using System.Configuration;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Designer
{
    public class SpreadsheetIOConfiguration : ConfigurationElement, ISpreadsheetIOConfiguration
    {
        [ConfigurationProperty("ValidateLengthOnLoad", DefaultValue = "true")]
        public bool ValidateLengthOnLoad
        {
            get
            {
                return (bool)this["ValidateLengthOnLoad"];
            }

            set
            {
                this["ValidateLengthOnLoad"] = value;
            }
        }

        /// <summary>
        /// Copies that one setting from any ISpreadsheetIOConfiguration; Source must be non-null.
        /// </summary>
        public void CopyFrom(ISpreadsheetIOConfiguration Source)
        {
            ValidateLengthOnLoad = Source.ValidateLengthOnLoad;
        }
    }
}
