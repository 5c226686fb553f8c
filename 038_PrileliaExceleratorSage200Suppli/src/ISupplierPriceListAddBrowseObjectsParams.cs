/*
 * Extends the Sage 200 browse-object parameters with settable browses for suppliers, price source,
 * lead-time units and price-list stock items, so one object carries all of them.
 */
#region using directives

using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.SupplierPriceList.Browse;

#endregion

namespace Prilelia.Excelerator.Sage200.SupplierPriceList
{
    public interface ISupplierPriceListAddBrowseObjectsParams : IS200AddBrowseObjectsParams
    {
        /// <summary>
        /// The Supplier Browse.
        /// </summary>
        SuppliersBrowse SuppliersBrowse { get; set; }

        PriceSource PriceSourceBrowse { get; set; }

        LeadTimeUnits LeadTimeUnitsBrowse { get; set; }

        /// <summary>
        /// Holds the stock browse declared in this assembly's Browse namespace.
        /// </summary>
        SupplierPriceListStockBrowse SupplierPriceListStockBrowse { get; set; }
    }
}
