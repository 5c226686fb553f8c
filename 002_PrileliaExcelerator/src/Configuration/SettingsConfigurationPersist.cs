/*
 * Binds SettingsSection to the fixed section name "ExceleratorSettings" in the per-user
 * Excelerator config files.
 */
using System.Configuration;

namespace Prilelia.Excelerator.Configuration
{
    class SettingsConfigurationPersist : ExBaseConfiguration<SettingsSection>
    {
        protected override string SectionName
        {
            get
            {
                return "ExceleratorSettings";
            }
        }
    }
}
