/*
 * Sales-order extension of the order browse parameters. It adds project code, revenue item, cost
 * item, fulfilment, customer, payment method and delivery address browses. MainEntityBrowse holds
 * the owning order browse, and OptionsConfigurationService is the kind of options service that the
 * Order base reads its settings from. Every member shown here can be read and set.
 */
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;

namespace Prilelia.Excelerator.Sage200.Browses.SOP
{
    public interface ISOAddBrowseObjectsParams<THeader, TDetail> : IOrderAddBrowseObjectParams<THeader, TDetail>, IS200AddBrowseObjectsParams where THeader : SalesOrderDTOBase where TDetail : SalesOrderItemDTO
    {
        ProjectCodesBrowse<TDetail, THeader> ProjectCodesBrowse { get; set; }
        Order.RevenueItems<TDetail> RevenueItems { get; set; }
        Order.CostItems<TDetail> CostItems { get; set; }
        FullFilmentsBrowse FullFilmentsBrowse { get; set; }
        SOPCustomersBrowse<THeader> SOPCustomerBrowse { get; set; }
        PaymentMethodsBrowse PaymentMethodBrowse { get; set; }
        IOrder MainEntityBrowse { get; set; }
        DeliveryAddressesBrowse<THeader> DeliveryAddressesBrowse { get; set; }
        IOptionsConfigurationService OptionsConfigurationService { get; set; }
    }
}
