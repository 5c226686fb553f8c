/*
 * Binds ApplicationSection to the fixed section name "ApplicationSettings" in the per-user
 * Excelerator config files.
 */
using System.Configuration;

namespace Prilelia.Excelerator.Configuration
{
    class ApplicationConfigurationPersist : ExBaseConfiguration<ApplicationSection>
    {
        protected override string SectionName
        {
            get
            {
                return "ApplicationSettings";
            }
        }
    }
}
