using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;

namespace Prilelia.Tests.Sage200Server
{
    // The CRM settings as the user keeps them (the settings screen's store is the client's).
    public class CrmSettingsStore : ICRMSettings
    {
        public CRMSettingsDTO Settings { get; set; } = new CRMSettingsDTO();

        public CRMSettingsDTO ReadSettings() => Settings;
    }
}
