/*
 * Supplier price list access turns a batch or a single fetch request into price list DTOs. It
 * lists price sources and lead time units for pickers. It also resolves a supplier, a lead time
 * unit or a stock item supplier from a text key.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.PriceList;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.Stock;
using Prilelia.DTO.Base.Models;
namespace Prilelia.Sage200.Finance.Server.PurchaseLedger
{
    /// <summary>
    /// Gets supplier price list from Sage
    /// </summary>
    public interface ISupplierPriceListSDAO : ISageBaseDAO
    {
        List<SupplierPriceListDTO> GetSupplierStockItems(List<SupplierStockItemsFetchDTO> suppliersStockItemsFetchDTO);
        List<CodeAndNameDTO> GetPriceSource();
        SupplierPriceListDTO GetSupplierStockItem(SupplierStockItemsFetchDTO supplierStockItemsFetchDTO);
        List<CodeAndNameDTO> GetLeadTimeUnits();
        Supplier FindSupplier(string accountReference);
        /// <summary>
        /// The object return type leaves the lead time unit's type open, so callers must cast it.
        /// </summary>
        object FindLeadTimeUnit(string leadTimeUnit);
        StockItemSuppliers FindStockItemSupplier(string accountReference);
        List<object> SupplierPriceListByFieldsAsObjects(BrowseGetDataArgs dataArgs);
    }
}
