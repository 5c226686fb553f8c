using Prilelia.Sage200.Server.Types;

namespace Prilelia.Excelerator.Sage200.Browses
{
    /// <summary>
    /// Browse parameters of a master data module (customers, suppliers) for its record type.
    /// </summary>
    public interface IMasterAddBrowseObjectsParams<T> : IS200AddBrowseObjectsParams where T : MasterDTO
    {
    }
}
