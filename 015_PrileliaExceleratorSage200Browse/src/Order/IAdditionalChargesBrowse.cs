using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    /// <summary>
    /// The additional charges picker that an order line's code opens from the right-click menu.
    /// </summary>
    public interface IAdditionalChargesBrowse : IBrowse
    {
    }
}
