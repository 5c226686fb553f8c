using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Excelerator.Sage200.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Finance
{
    /// <summary>
    /// What every Sage 200 module gets from the container: the base services and the module's
    /// item print.
    /// </summary>
    public interface IS200ExceleratorBaseServiceAggregate : IExceleratorBaseServiceAggregate
    {
        IItemPrint ItemPrint { get; set; }
    }

    /// <summary>
    /// A master data module's services, with the browse its records are downloaded through.
    /// </summary>
    public interface IS200MasterExceleratorServiceAggregate : IS200ExceleratorBaseServiceAggregate
    {
        IMasterDownloadBrowse MasterDownloadBrowse { get; set; }
    }

    /// <summary>
    /// An order module's services: the additional charges picker, the line deletion browse and
    /// the order browse its orders are downloaded through.
    /// </summary>
    public interface IOrderExceleratorServiceAggregate : IS200ExceleratorBaseServiceAggregate
    {
        IAdditionalChargesBrowse AdditionalChargesBrowse { get; set; }

        OrderDetailsBrowse.Factory DeleteOrderDetailsBrowseFactory { get; set; }

        IOrder OrderEntityBrowse { get; set; }
    }
}
