/*
 * Binds SpreadsheetIOConfigSection to the fixed section name "SpreadsheetIOSettings" in the
 * per-user Excelerator config files.
 */
using System.Configuration;

namespace Prilelia.Excelerator.Configuration
{
    class SpreadsheetIOConfigurationPersist : ExBaseConfiguration<SpreadsheetIOConfigSection>
    {
        protected override string SectionName
        {
            get
            {
                return "SpreadsheetIOSettings";
            }
        }
    }
}
