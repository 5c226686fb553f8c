/*
 * Declares the browse-holder interfaces for purchase orders and returns. The base interface,
 * generic over header and detail types, carries the supplier, project code and project item
 * browses. One extension adds the generic purchase order browse, and the other fixes the types to
 * return DTOs and adds the returns browse.
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Excelerator.Sage200.PurchaseOrder.Browses;
using Prilelia.Excelerator.Sage200.PurchaseOrder.Browses.Browses;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder
{
    public interface IPurchaseOrderAddBrowseObjectsBaseParams<TItem, TDetail> : IOrderAddBrowseObjectParams<TItem, TDetail>, IS200AddBrowseObjectsParams
        where TItem : PurchaseOrderDTOBase
        where TDetail : PurchaseOrderDetailDTO
    {
        POSuppliersBrowse<TItem> SuppliersBrowse { get; set; }
        OrderProjectCodesBrowse<TDetail, TItem> ProjectCodesBrowse { get; set; }
        OrderProjectItemsBrowse<TDetail> ProjectItemsBrowse { get; set; }
    }

    public interface IPurchaseOrderAddBrowseObjectsParams<TItem, TDetail> : IPurchaseOrderAddBrowseObjectsBaseParams<TItem, TDetail>, IOrderAddBrowseObjectParams<TItem, TDetail>, IS200AddBrowseObjectsParams
        where TItem : PurchaseOrderDTOBase
        where TDetail : PurchaseOrderDetailDTO
    {
        PurchaseOrderBrowse<TItem, TDetail> poBrowse { get; set; }
    }

    /// <summary>
    /// The types are fixed to POReturnDTO and POReturnDetailDTO, the same types
    /// PurchaseReturnsBrowse is built on.
    /// </summary>
    public interface IPurchaseReturnAddBrowseObjectsParams : IPurchaseOrderAddBrowseObjectsBaseParams<POReturnDTO, POReturnDetailDTO>, IOrderAddBrowseObjectParams<POReturnDTO, POReturnDetailDTO>, IS200AddBrowseObjectsParams
    {
        PurchaseReturnsBrowse prBrowse { get; set; }
    }
}
