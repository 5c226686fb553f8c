using System.Collections.Generic;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PriceList;

namespace Prilelia.Excelerator.Sage200.SupplierPriceList
{
    /// <summary>
    /// Attaches the price list lookups to the supplier, stock item, price source, lead time unit
    /// and expiry date ranges; each browse is created only when its range's lookup is used.
    /// </summary>
    public class SupplierPriceListAddBrowseObjects : S200AddBrowseObjectsBase
    {
        private readonly ISupplierPriceListAddBrowseObjectsParams _objectsParams;

        public SupplierPriceListAddBrowseObjects(ISupplierPriceListAddBrowseObjectsParams objectsParams) : base(objectsParams)
        {
            _objectsParams = objectsParams;
        }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            var p = _objectsParams;
            FindItem<SupplierPriceListDTO>(x => x.AccountReference, exMetaDataList).BrowseObjectFunc = () => p.SuppliersBrowse;
            FindItem<StockItemSupplierDTO>(x => x.StockItemCode, exMetaDataList).BrowseObjectFunc = () => p.SupplierPriceListStockBrowse;
            FindItem<StockItemSupplierDTO>(x => x.PriceSource, exMetaDataList).BrowseObjectFunc = () => p.PriceSourceBrowse;
            FindItem<StockItemSupplierDTO>(x => x.LeadTimeUnit, exMetaDataList).BrowseObjectFunc = () => p.LeadTimeUnitsBrowse;
            FindItem<StockItemSupplierDTO>(x => x.ListPriceExpiryDate, exMetaDataList).BrowseObjectFunc = () => DateBrowse;
        }
    }
}
