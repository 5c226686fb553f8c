/*
 * Binds DesignerSection to the fixed section name "DesignerSettings" in the per-user Excelerator
 * config files.
 */
using System.Configuration;

namespace Prilelia.Excelerator.Configuration
{
    class DesignerConfigurationPersist : ExBaseConfiguration<DesignerSection>
    {
        protected override string SectionName
        {
            get
            {
                return "DesignerSettings";
            }
        }
    }
}
