using Sage.Accounting;

namespace Prilelia.Sage200.Manufacturing.Server.Support
{
    /// <summary>
    /// Asks Sage, on every call, whether the Manufacturing module is enabled for the active company.
    /// </summary>
    public class ManufacturingModuleCheck : IManufacturingModuleCheck
    {
        public bool IsManufcturingEnabled()
        {
            return Application.IsModuleEnabled(LedgerNumberEnum.Manufacturing);
        }
    }
}
