/*
 * Gathers the lookup browses and the order service that an order browse needs when adding its
 * sub-browses. Lookups tied to detail lines are typed by TDetail, so each binds to the detail
 * DTO's properties. Tax codes appear twice, once bound to the header type and once to the detail
 * type. OrderAPI is a service rather than a browse.
 */
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Browses
{
    public interface IOrderAddBrowseObjectParams<THeader, TDetail> : IS200AddBrowseObjectsParams where THeader : OrderDTO where TDetail : OrderStandardItemDTO
    {
        /// <summary>
        /// Bound to header properties, while TaxCodesBrowse below binds to detail lines.
        /// </summary>
        TaxCodesBrowseBaseGeneric<THeader> TaxCodesHeaderBrowse { get; set; }
        TaxCodesBrowseBaseGeneric<TDetail> TaxCodesBrowse { get; set; }
        NL.CostCentres CostCentres { get; set; }
        SOP.WarehousesBrowse<TDetail> WarehousesBrowse { get; set; }
        Order.NominalAccountsBrowse<TDetail> NominalAccountsBrowse { get; set; }
        CountryCodes CountryCodesBrowse { get; set; }
        NL.Departments DepartmentsBrowse { get; set; }
        SOP.SellingUnitsBrowse<TDetail> SellingUnitsBrowse { get; set; }
        Order.ConfirmationsBrowse ConfirmationsBrowse { get; set; }
        Order.OrderAnalysisCodesBrowse OrderAnalysisCodesBrowse { get; set; }
        IOrderAPI OrderAPI { get; set; }
        NewStockBrowse<TDetail> NewStockBrowse { get; set; }
    }
}
