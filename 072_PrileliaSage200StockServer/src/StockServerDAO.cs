/*
 * Reads stock items from the Sage 200 object store and turns them into StockDto, StockLevelDTO and
 * code-and-name lists for a client. CreateDTOFromSageObject is the central mapper: the product and
 * warehouse queries pass each StockItem to it, and it calls private Populate helpers that each
 * fill one section of the DTO, with each optional section gated by a named group in
 * DownloadOptions, where null means every group. Warehouse and bin balances go through
 * PopulateLocationWithBins and PopulateBinDetails, which the full mapper, the stock-level sync and
 * the per-warehouse lookup all share. Product groups and analysis code mappings are cached at
 * process level through the base class cache manager, and BOM option names pass through one static
 * replacement table shared by every instance.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Master;
using Prilelia.Sage200.Types.DAO;
using Prilelia.Sage200.Finance.Server.Stock;
using Sage.Manufacturing.BusinessObjects.Stock;
using Sage.Manufacturing.BusinessObjects.Stock.Factories;
using Sage.Accounting.Stock;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Sage.Accounting.Stock.Views;
using Sage.Manufacturing.BusinessObjects;
using Sage.Manufacturing.BusinessObjects.SystemManager;
using Sage.Manufacturing.BusinessObjects.SystemManager.Factories;
using Prilelia.Sage200.Finance.Server.CoreBrowse;
using Sage.Accounting.Common;
using Prilelia.DTO.Base.Interfaces;

namespace Prilelia.Sage200.Stock.Server
{
    /// <summary>
    /// Data access for stock items built on MasterDAO, which supplies the cache manager, tax code
    /// lookup and event publisher used below and calls the overrides GetSageObjectForCode,
    /// GetSageCollectionObject and CreateDTOFromSageObject.
    /// </summary>
    public class StockServerDAO : MasterDAO<StockDto>
    {
        /// <summary>
        /// Used only by GetDefaultWarehouses, which hands the stock code straight to it.
        /// </summary>
        private readonly IWarehouseSDAO _warehouseSDAO;
        /// <summary>
        /// Asked twice per mapped item whether BOM or manufacturing is enabled; when it reports
        /// false, both the manufacturing section and BOMOption are left unset.
        /// </summary>
        private readonly IStockSystemValuesProvider _stockSystemValuesProvider;
        /// <summary>
        /// Static, so every instance reads the same table; it stays null until
        /// BOMOptionsReplacement first runs and is then never rebuilt.
        /// </summary>
        private static Dictionary<string, string> _bomOptionsReplacement;

        /// <summary>
        /// Both extra dependencies are checked before the fields are assigned, so a null argument
        /// fails at construction rather than at the first lookup; the aggregate and access check
        /// are passed on to the base class unchecked here.
        /// </summary>
        public StockServerDAO(IDAOServiceAggregate daoServiceAggregate, IWarehouseSDAO warehouseSDAO,
            IStockSystemValuesProvider stockSystemValuesProvider, IModuleAccessCheck moduleAccessCheck) :
            base(daoServiceAggregate, moduleAccessCheck)
        {
            if (warehouseSDAO == null)
            {
                throw new ArgumentNullException("warehouseSDAO");
            }

            if (stockSystemValuesProvider == null)
            {
                throw new ArgumentNullException("stockSystemValuesProvider");
            }

            this._warehouseSDAO = warehouseSDAO;
            this._stockSystemValuesProvider = stockSystemValuesProvider;
        }

        /// <summary>
        /// Gets the available pricing sources
        /// </summary>
        public List<CodeAndNameDTO> GetPricingSource()
        {
            // The two names are the same strings PopulateSupplier writes into PriceSource, so a
            // client can match a supplier's price source against this list; Code is left unset.
            return new List<CodeAndNameDTO>
            {
                new CodeAndNameDTO {Name = "LastBuyingPrice"},
                new CodeAndNameDTO {Name = "ListPrice"},
            };
        }

        /// <summary>
        /// Returns one DTO per code that has a record in the named warehouse; codes without one are
        /// dropped, so the result can be shorter than the input.
        /// </summary>
        public List<StockDto> GetStockItemsInWarehouse(List<string> codes, string warehouse)
        {
            return this.GetStockItemInternal(codes, warehouse);
        }

        /// <summary>
        /// Cached at process level under the region StockAnalysisCodeMappings, keyed by the
        /// property name, so the uncached overload runs at most once per name while the cache holds
        /// the entry; the found flag is filled by the cache manager and not read here.
        /// </summary>
        public AnalysisCodeMapping GetAnalysisCodeMapping(string analysisCodeProperty, ICacheManager cacheManager)
        {
            bool found = false;
            return (AnalysisCodeMapping)cacheManager.GetCacheItem(CacheLevel.ProcessLevel,
                "StockAnalysisCodeMappings", analysisCodeProperty, delegate { return GetAnalysisCodeMapping(analysisCodeProperty); },
                ref found);
        }

        /// <summary>
        /// Loads every analysis code mapping for the stock item class and returns the first whose
        /// PropertyName matches, or null when none does.
        /// </summary>
        public AnalysisCodeMapping GetAnalysisCodeMapping(string analysisCodeProperty)
        {
            var collection = AnalysisCodeMappingCollection.GetAnalysisCodeMappingCollectionForClassName(
                    STBrowseServices.StockItemClassName);
            AnalysisCodeMapping analysisCode = null;
            // Both sides are coalesced to an empty string, so a null argument matches a mapping
            // whose PropertyName is null or empty, and the loop breaks on the first hit, so later
            // duplicates are ignored.
            foreach (AnalysisCodeMapping analysiscode in collection.Cast<AnalysisCodeMapping>().Where(code1 => (code1.PropertyName ?? "") == (analysisCodeProperty ?? "")))
            {
                analysisCode = analysiscode;
                break;
            }

            return analysisCode;
        }

        /// <summary>
        /// For BOM there are distint options
        /// </summary>
        public List<CodeAndNameDTO> BOMOptions()
        {
            // Each BOMItemTypeEnum name has EnumBOMItemType removed to form the code, with an
            // empty name; a name such as EnumBOMItemTypeStocked would become Stocked.
            List<CodeAndNameDTO> bomOptions =
                Enum.GetNames(typeof(BOMItemTypeEnum))
                .Select(name => new CodeAndNameDTO(name.Replace("EnumBOMItemType", String.Empty), String.Empty))
                .ToList();
            // Codes found in the replacement table are swapped in place, so Stocked becomes Built
            // Item; this is the same swap CreateDTOFromSageObject applies to BOMOption, keeping
            // the list and the DTO value in step.
            foreach (CodeAndNameDTO list in bomOptions)
            {
                if (BOMOptionsReplacement().ContainsKey(list.Code))
                {
                    list.Code = BOMOptionsReplacement()[list.Code];
                }
            }

            return bomOptions;
        }

        /// <summary>
        /// Get the list of DTO details that needs to be changed
        /// </summary>
        public static Dictionary<string, string> BOMOptionsReplacement()
        {
            // Built on first call and reused afterwards; adding a key whose text does not match a
            // stripped enum name has no effect on either caller.
            if (_bomOptionsReplacement == null)
            {
                _bomOptionsReplacement = new Dictionary<string, string>();
                _bomOptionsReplacement.Add("Stocked", "Built Item"); // The key must match one of the Defined BOMItemTypeEnum
            }

            return _bomOptionsReplacement;
        }

        public List<CodeAndNameDTO> BuiltOrBoughtOption()
        {
            // These two strings are the only values PopulateManufacturingDetails writes into
            // BuiltOrBought.
            return new List<CodeAndNameDTO>(new[]
            {
                new CodeAndNameDTO("Default Built", String.Empty),
                new CodeAndNameDTO("Default Bought", String.Empty),
            });
        }

        public List<CodeAndNameDTO> GetCostHeadings()
        {
            // Only cost headings of type Manual are returned, so every Name in the list is the
            // enum name of Manual, while Code carries the heading's own name.
            var query = CostHeadingCollectionFactory.Factory.CreateNew();
            query.Query.Filters.Add(new Sage.ObjectStore.Filter("CostHeadingType", Sage.Common.Data.FilterOperator.Equals, CostHeadingType.Manual));
            List<CodeAndNameDTO> costHeadingsList = new List<CodeAndNameDTO>();
            foreach(CostHeading ch in query)
            {
                costHeadingsList.Add(new CodeAndNameDTO
                {
                    Code = ch.Name,
                    Name = Enum.GetName(typeof(CostHeadingType), ch.CostHeadingType)
                });
            }
            return costHeadingsList;
        }

        public List<CodeAndNameDTO> GetDefaultWarehouses(string stockCode)
        {
            return this._warehouseSDAO.Warehouses(stockCode);
        }

        /// <summary>
        /// Gets a list of stock items updated after the updated date
        /// </summary>
        public List<StockDto> GetLastUpdatedProducts(DateTime lastUpdated)
        {
            // The filter is greater than or equal, so an item updated exactly at lastUpdated is
            // returned again; passing the previous sync time therefore repeats boundary items
            // rather than missing them.
            StockItems query = new StockItems();
            query.Query.Filters.Add(new Sage.ObjectStore.Filter("DateTimeUpdated", Sage.Common.Data.FilterOperator.GreaterThanOrEqualTo, lastUpdated));
            List<StockDto> stockDTOs = new List<StockDto>();
            foreach (Object item in query)
            {
                // Null download options make CreateDTOFromSageObject fill every section, including
                // suppliers, units, locations and bins, for each changed item.
                stockDTOs.Add(this.CreateDTOFromSageObject(item, null));
            }
            return stockDTOs;
        }

        /// <summary>
        /// Produces only code, URN and balances for items changed at or after lastSyncTime, a
        /// lighter result than GetLastUpdatedProducts for the same filter.
        /// </summary>
        public List<StockLevelDTO> GetLastUpdatedStock(DateTime lastSyncTime)
        {
            StockItems items = new StockItems();
            items.Query.Filters.Add(new Sage.ObjectStore.Filter("DateTimeUpdated", Sage.Common.Data.FilterOperator.GreaterThanOrEqualTo, lastSyncTime));
            List<StockLevelDTO> stockResult = new List<StockLevelDTO>();
            foreach (StockItem stock in items)
            {
                StockLevelDTO stockDto = new StockLevelDTO();
                stockDto.Code = stock.Code;
                // Item is the record's key object, converted to a 64-bit number to serve as URN,
                // the same way CreateDTOFromSageObject does.
                stockDto.URN = Convert.ToInt64(stock.Item);
                var overallStockBalance = stockDto.OverallStockDetails;
                // get overall balance
                overallStockBalance.Allocated = (double)stock.Holding.QuantityAllocated;
                // FreeStock here is the item-wide FreeStockAvailable, whereas each location below
                // uses the warehouse's free stock less reserved quantities.
                overallStockBalance.FreeStock = (double)stock.Holding.FreeStockAvailable;
                overallStockBalance.OnOrder = (double)stock.Holding.QuantityOnPOPOrder;
                overallStockBalance.TotalInStock = (double)stock.Holding.QuantityInStock;

                // One location per warehouse the item is held in, each with its bins sorted by
                // allocation priority.
                foreach (WarehouseItem wareItem in stock.Warehouses)
                {
                    LocationStockDto location = new LocationStockDto();
                    PopulateLocationWithBins(location, wareItem);
                    stockDto.Locations.Add(location);
                }
                stockResult.Add(stockDto);
            }
            return stockResult;
        }

        protected internal List<StockDto> GetStockItemInternal(List<string> codes, string warehouse)
        {
            var returnData = new List<StockDto>();
            // One view object is reused for every code, so its filters must be cleared at the
            // start of each pass or the previous code's filters would still apply.
            var query = new WarehouseStockItemViews();
            // A null list is treated as empty and yields an empty result rather than an exception.
            var batchedCodes = codes ?? new List<string>();
            foreach (string code in batchedCodes)
            {
                query.Query.Filters.Clear();
                query.Query.Filters.Add(new Sage.ObjectStore.Filter("Code", code));
                query.Query.Filters.Add(new Sage.ObjectStore.Filter("WarehouseName", warehouse));
                // Both filters must hold, so a match means this code is stocked in this exact
                // warehouse.
                query.Query.Filters.LogicalOperator = Sage.Common.Data.LogicalOperator.And;
                // First is read after the filters are set, which runs the query; null means no row
                // for this code and warehouse.
                var item = query.First;
                if (item != null)
                {
                    var stockItem = query.First.StockItem;
                    var dto = this.CreateDTOFromSageObject(stockItem, null);
                    // Only the requested warehouse is added, unlike the full Locations group in
                    // CreateDTOFromSageObject, which lists every warehouse.
                    dto.Locations = new LocationList();
                    returnData.Add(dto);
                    // BinItems set here is replaced inside PopulateLocationWithBins with a freshly
                    // built, sorted list.
                    var locations = new LocationStockDto() { BinItems = new BinList() };
                    PopulateLocationWithBins(locations, item.WarehouseItem);
                    dto.Locations.Add(locations);
                    // The stock item is disposed only after its DTO and location have been copied
                    // out; everything stored in the DTO is plain values.
                    stockItem.Dispose();
                }
            }
            return returnData;
        }

        /// <summary>
        /// The key's string form is both the cache key and the input to the factory, which parses
        /// it back to a long, so the key must print as a whole number; each product group is
        /// fetched once per process while cached.
        /// </summary>
        private static ProductGroup GetProductGroupByKey(Sage.Common.Data.DbKey dbKey, ICacheManager cacheManager)
        {
            bool found = false;
            return (ProductGroup)cacheManager.GetCacheItem(CacheLevel.ProcessLevel,
                "GetProductGroupByKey", dbKey.ToString(),
                x => ProductGroup.Fetch(new Sage.Common.Data.DbKey(long.Parse(x))), ref found);
        }

        /// <summary>
        /// Maps one StockItem to a StockDto. A null downloadOptions loads every section; otherwise
        /// each optional section is filled only when its group name, matched exactly as written
        /// here, is in Groups. Code, names, product group, tax code, flags, comments, barcode and
        /// BOMOption are always filled.
        /// </summary>
        protected override StockDto CreateDTOFromSageObject(Object sageObject, DownloadOptions downloadOptions)
        {
            var retStock = new StockDto();
            // The cast throws if the caller passes anything but a StockItem.
            var si = (StockItem)sageObject;
            retStock.Code = si.Code;
            retStock.Description = si.Description;
            retStock.Name = si.Name;
            retStock.Manufacturer = si.Manufacturer;
            retStock.PartNumber = si.PartNumber;

            // The product group decides three later branches: standard costing, landed costs and
            // unit handling.
            var productGroup = GetProductGroupByKey(si.ProductGroupDbKey, this.CacheManager);
            retStock.ProductGroupCode = productGroup.Code;
            retStock.StockUnit = si.StockUnitName;
            // The tax code supplies both the short code and the full name.
            var taxCode = this.GetTaxCodeByKey(si.TaxCodeDbKey, this.CacheManager);
            retStock.TaxCodeShort = taxCode.Code;
            retStock.TaxCode = taxCode.Name;
            // Booleans throughout the DTO are carried as the strings Y and N.
            retStock.AllowSalesOrders = si.AllowSalesOrder ? "Y" : "N";
            retStock.UseItemDescriptiononOrdersandInvoices = si.UseDescriptionOnDocs ? "Y" : "N";
            retStock.AverageBuyingPrice = (double)si.AverageBuyingPrice;
            retStock.URN = Convert.ToInt64(si.Item);

            //Stock Nomionals...
            if (downloadOptions == null || downloadOptions.Groups.Contains("StockNominals"))
            {
                PopulateStockNominals(retStock, si);
            }
            retStock.CommodityCode = si.CommodityCode;
            if (si.CountryOfOrigin != null)
            {
                retStock.CountryOfOrigin = si.CountryOfOrigin.Code;
            }
            retStock.Weight = (double)si.Weight;
            retStock.StockTakeCyclePeriod = si.StocktakeCyclePeriod;
            retStock.UseSupplimentaryUnits = si.UsesSupplementaryUnit ? "Y" : "N";
            retStock.SupplementaryUnitRatio = (double)si.SupplementaryUnitConversionRatio;
            retStock.SuppressMassOnDeclaration = si.SuppressNetMass ? "Y" : "N";
            retStock.UseReverseChargeVATRules = si.UsesRCV ? "Y" : "N";
            retStock.WEEEItem = si.IsWEEEItem ? "Y" : "N";
            // The enum text has every occurrence of Enum removed before it is stored.
            retStock.LabelPrintingOptions = si.LabelPrintingOptionType.ToString().Replace("Enum", string.Empty);
            retStock.Status = si.StockItemStatus == StockItemStatusEnum.Active ? "Y" : "N";
            // For standard-cost groups the average buying price set above is overwritten with the
            // standard cost, so the field holds whichever cost the group actually uses.
            if (productGroup.CostingMethod == CostingMethodTypeEnum.Standard)
            {
                retStock.AverageBuyingPrice = (double)si.StandardCost;
            }
            // InactivationDate is set only for inactive items; active items leave it at the DTO's
            // default.
            if (retStock.Status == "N")
            {
                retStock.InactivationDate = si.InactiveDate;
            }

            //Landed Costs...
            if (productGroup.UseLandedCosts)
            {
                // Landed cost is a display string: NA for none, the per-item amount rounded to two
                // places, or the percentage rounded to two places followed by a percent sign. Any
                // other type, or a group without landed costs, leaves the field unset.
                if (si.LandedCostsType == LandedCostsTypeEnum.None)
                {
                    retStock.LandedCost = "NA";
                }
                else if (si.LandedCostsType == LandedCostsTypeEnum.PerItem)
                {
                    retStock.LandedCost = Sage.Common.Helper.NumberHelper.Round(si.LandedCostsPerItem, 2).ToString();
                }
                else if (si.LandedCostsType == LandedCostsTypeEnum.Percentage)
                {
                    retStock.LandedCost = Sage.Common.Helper.NumberHelper.Round(si.LandedCostsPercentage, 2) + "%";
                }
            }

            //Build the search categories...
            if (downloadOptions == null || downloadOptions.Groups.Contains("SeachCategories"))
            {
                // An existing list is appended to rather than replaced, and ArrayOffset numbers
                // the categories from 1 in Sage order.
                if (retStock.SearchCategories == null)
                {
                    retStock.SearchCategories = new List<ItemSearchDTO>();
                }

                var index = 1;
                foreach (StockItemSearchCatVal searchCat in si.SearchCategories)
                {
                    var searchDto = this.PopulateSearchCategory(null, searchCat);
                    searchDto.ArrayOffset = index;
                    retStock.SearchCategories.Add(searchDto);
                    index++;
                }
            }

            //Suppliers (including preferred supplier)
            if (downloadOptions == null || downloadOptions.Groups.Contains("StockSuppliers"))
            {
                // At most five suppliers are copied, into the fixed slots Supplier1 to Supplier5.
                this.PopulateStockSuppliers(retStock, si);
            }

            //Alternatives
            if (downloadOptions == null || downloadOptions.Groups.Contains("StockAlternatives"))
            {
                this.PopulateStockAlternatives(retStock, si);
            }

            //Memo
            if (downloadOptions == null || downloadOptions.Groups.Contains("StockMemos"))
            {
                // At most ten memos are copied, into Memo1 to Memo10 in order.
                this.PopulateStockMemos(retStock, si);
            }

            // Reset to an empty list even when the Units group is excluded, so the property is
            // never left as it was.
            retStock.SalesAndPurchaseUnits = new List<StockUnitUOM>();
            if (downloadOptions == null || downloadOptions.Groups.Contains("Units"))
            {
                if (productGroup.DoItemsUseUnits)
                {
                    // Units are read only when the product group uses them; otherwise the base
                    // unit and unit lists stay empty.
                    retStock.BaseUnit.UnitName = si.BaseUnitOfMeasure.Unit.Name;
                    retStock.BaseUnit.UnitPrecision = si.BaseUnitOfMeasure.MultipleOfBaseUnit;

                    var index = 1;
                    foreach (StockItemUnitUOMType uom in si.UnitUoMTypes)
                    {
                        var stockUnitUOM = new StockUnitUOM();
                        StockItemUnit stockUnit = uom.StockItemUnit;
                        stockUnitUOM.MultipleOfBaseUnit = (double)stockUnit.MultipleOfBaseUnit;
                        stockUnitUOM.UnitPrecision = stockUnit.UnitPrecision;
                        stockUnitUOM.UnitName = stockUnit.Unit.Name;
                        stockUnitUOM.UseOwnPrice = stockUnit.UseOwnPrice ? "Y" : "N";

                        //Stock item's BaseUnit will get sent in a different +tag...
                        if (uom.UnitOfMeasureType == UnitTypeEnum.Additional)
                        {
                            stockUnitUOM.Type = "Additional";
                        }
                        else if (uom.UnitOfMeasureType == UnitTypeEnum.Base)
                        {
                            retStock.ProductGroupBaseUnit = stockUnitUOM;
                            continue;
                        }
                        else if (uom.UnitOfMeasureType == UnitTypeEnum.Stock)
                        {
                            retStock.ProductGroupStockUnit = stockUnitUOM;
                            continue;
                        }

                        // A unit whose type is none of the three checked keeps Type unset but is
                        // still numbered and added to SalesAndPurchaseUnits.
                        stockUnitUOM.ArrayOffset = index;
                        index++;
                        retStock.SalesAndPurchaseUnits.Add(stockUnitUOM);
                    }
                }
            }

            retStock.CommentDespatchNote = si.DefaultDespatchNoteComment;
            retStock.CommentPickingList = si.DefaultPickingListComment;

            if (downloadOptions == null || downloadOptions.Groups.Contains("Manufacturing"))
            {
                // Manufacturing details need both the group and an enabled module, and are skipped
                // when no manufacturing record exists for the code.
                if (_stockSystemValuesProvider.IsBOMOrManufacturingEnabled())
                {
                    MseStockItem mseStockItem = MseStockItemFactory.Factory.Fetch(si.Code);
                    if (mseStockItem != null)
                    {
                        PopulateManufacturingDetails(si, mseStockItem, retStock);
                    }
                }
            }

            if (downloadOptions == null || downloadOptions.Groups.Contains("Balance"))
            {
                // Item-wide balances, distinct from the per-warehouse balances filled under
                // Locations.
                var overallStockBalance = retStock.StockBalanceDto;
                // get overall balance
                overallStockBalance.Allocated = (double)si.Holding.QuantityAllocated;
                overallStockBalance.FreeStock = (double)si.Holding.FreeStockAvailable;
                overallStockBalance.OnOrder = (double)si.Holding.QuantityOnPOPOrder;
                overallStockBalance.TotalInStock = (double)si.Holding.QuantityInStock;
            }

            //Spare Data
            if (downloadOptions == null || downloadOptions.Groups.Contains("SpareData"))
            {
                this.PopulateSpareData(si, retStock);
            }

            //Barcode
            retStock.Barcode = si.Barcode;

            //Analysis Codes ( via Pass thru management )
            if (downloadOptions == null || downloadOptions.Groups.Contains("AnalysisCodes"))
            {
                this.PopulateAnalysisCodes(retStock, si);
            }

            // BOMOption ignores download options and depends only on the module setting; the
            // stripped enum name goes through the same replacement table as BOMOptions, so Stocked
            // is reported as Built Item.
            if (_stockSystemValuesProvider.IsBOMOrManufacturingEnabled())
            {
                string bomOption = si.BOMItemType.ToString().Replace("EnumBOMItemType", string.Empty);
                retStock.BOMOption = BOMOptionsReplacement().ContainsKey(bomOption) ? BOMOptionsReplacement()[bomOption] : bomOption;
            }

            //Locations....
            if (downloadOptions == null || downloadOptions.Groups.Contains("Locations"))
            {
                // A new list replaces any existing one, with one entry per warehouse the item is
                // held in.
                retStock.Locations = new LocationList();
                foreach (WarehouseItem wareItem in si.Warehouses)
                {
                    var location = new LocationStockDto();
                    PopulateLocationWithBins(location, wareItem);
                    retStock.Locations.Add(location);
                }
            }

            //Batch and Serial Number Details
            if (downloadOptions == null || downloadOptions.Groups.Contains("BatchAndSerialNumber"))
            {
                this.PopulateBatchAndSerialNumberDetails(retStock, si);
            }
            // Published after every section is filled, so subscribers see the finished DTO
            // alongside the source item and can adjust it before it is returned.
            EventPublisher.Publish(new DownloadArgument(ModuleTypeEnum.Stocks, si, retStock));

            return retStock;
        }

        private void PopulateStockMemos(StockDto stock, StockItem si)
        {
            // Caps at ten; with three notes only Memo1 to Memo3 are filled and the rest keep their
            // defaults.
            int count = si.MemoNotes.Count > 10 ? 10 : si.MemoNotes.Count;
            for (int i = 1; i <= count; i++)
            {
                // The loop counts from 1 to match the slot names, so the note index is one less.
                var stockItemMemoNote = si.MemoNotes[i - 1];
                switch (i)
                {
                    case 1:
                        this.PopulateMemo(stockItemMemoNote, stock.Memo1);
                        break;
                    case 2:
                        this.PopulateMemo(stockItemMemoNote, stock.Memo2);
                        break;
                    case 3:
                        this.PopulateMemo(stockItemMemoNote, stock.Memo3);
                        break;
                    case 4:
                        this.PopulateMemo(stockItemMemoNote, stock.Memo4);
                        break;
                    case 5:
                        this.PopulateMemo(stockItemMemoNote, stock.Memo5);
                        break;
                    case 6:
                        this.PopulateMemo(stockItemMemoNote, stock.Memo6);
                        break;
                    case 7:
                        this.PopulateMemo(stockItemMemoNote, stock.Memo7);
                        break;
                    case 8:
                        this.PopulateMemo(stockItemMemoNote, stock.Memo8);
                        break;
                    case 9:
                        this.PopulateMemo(stockItemMemoNote, stock.Memo9);
                        break;
                    case 10:
                        this.PopulateMemo(stockItemMemoNote, stock.Memo10);
                        break;
                    default:
                        break;
                }
            }
        }

        private void PopulateStockAlternatives(StockDto stock, StockItem si)
        {
            // The bound is the last index to copy: five or more alternatives give 4, so five are
            // copied; two give 1, copying two; none give -1, so the loop does not run.
            var alternativeCount = si.AlternativeItems.Count > 5 ? 4 : si.AlternativeItems.Count - 1;
            for (int i = 0; i <= alternativeCount; i++)
            {
                switch (i)
                {
                    case 0:
                        this.PopulateAlternative(stock.Alternative1, si.AlternativeItems[i]);
                        break;
                    case 1:
                        this.PopulateAlternative(stock.Alternative2, si.AlternativeItems[i]);
                        break;
                    case 2:
                        this.PopulateAlternative(stock.Alternative3, si.AlternativeItems[i]);
                        break;
                    case 3:
                        this.PopulateAlternative(stock.Alternative4, si.AlternativeItems[i]);
                        break;
                    case 4:
                        this.PopulateAlternative(stock.Alternative5, si.AlternativeItems[i]);
                        break;
                    default:
                        break;
                }
            }

        }

        private void PopulateStockSuppliers(StockDto stock, StockItem si)
        {
            // Same bounding as alternatives: at most five suppliers are copied, in Sage order, so
            // a preferred supplier beyond the fifth is not included.
            var supplierLoopCount = si.Suppliers.Count > 5 ? 4 : si.Suppliers.Count - 1;
            for (int i = 0; i <= supplierLoopCount; i++)
            {
                switch (i)
                {
                    case 0:
                        this.PopulateSupplier(stock.Supplier1, si.Suppliers[i]);
                        break;
                    case 1:
                        this.PopulateSupplier(stock.Supplier2, si.Suppliers[i]);
                        break;
                    case 2:
                        this.PopulateSupplier(stock.Supplier3, si.Suppliers[i]);
                        break;
                    case 3:
                        this.PopulateSupplier(stock.Supplier4, si.Suppliers[i]);
                        break;
                    case 4:
                        this.PopulateSupplier(stock.Supplier5, si.Suppliers[i]);
                        break;
                    default:
                        break;
                }
            }
        }

        private void PopulateStockNominals(StockDto stock, StockItem si)
        {
            // Each nominal code lands in the slot for its usage type; if two share a type the
            // later one overwrites the earlier, and other usage types are skipped.
            var nominalCount = si.NominalCodes.Count - 1;
            for (int i = 0; i <= nominalCount; i++)
            {
                var stockItemNominalCode = si.NominalCodes[i];
                switch (stockItemNominalCode.NominalUsageType)
                {
                    case NominalUsageTypeEnum.AccruedReceipts:
                        this.PopulateStockNominal(stockItemNominalCode, stock.AccruedReceiptsDefaultNominalCode);
                        break;
                    case NominalUsageTypeEnum.Issues:
                        this.PopulateStockNominal(stockItemNominalCode, stock.IssuesDefaultNominalCode);
                        break;
                    case NominalUsageTypeEnum.Revenue:
                        this.PopulateStockNominal(stockItemNominalCode, stock.RevenueDefaultNominalCode);
                        break;
                    case NominalUsageTypeEnum.Stock:
                        this.PopulateStockNominal(stockItemNominalCode, stock.StockDefaultNominalCode);
                        break;
                    default:
                        break;
                }
            }
        }

        private void PopulateBatchAndSerialNumberDetails(StockDto stock, StockItem si)
        {
            // The traceable type is always written, using the same conversion GetTraceableTypes
            // uses for its codes.
            stock.TraceableType = StockSDAO.ConvertTraceableToDTO(si.TraceableType);
            // The remaining fields are filled only for traceable items, so untraceable items leave
            // them at their defaults.
            if (si.TraceableType != TraceableTypeEnum.None)
            {
                if (si.TraceableType == TraceableTypeEnum.SerialNumber)
                {
                    // Duplicate numbering applies only to serial-numbered items, not batches.
                    stock.AllowDuplicateNumbers = si.AllowDuplicateNumbers;
                }
                stock.UsesAlternativeRef = si.UsesAlternativeRef;
                stock.UsesSellByDates = si.UsesSellByDate;
                stock.UsesUseByDates = si.UsesUseByDate;
                if (si.UsesUseByDate)
                {
                    // Shelf life is filled only for items that use use-by dates; the type is
                    // turned into text through the same enum argument GetShelfLifeType and
                    // ReadShelfLifeType use.
                    stock.ShelfLife = si.ShelfLife;
                    stock.ShelfLifeType = Utility.GetEnumText(InternalStockSDAO.GetShelfLifeEnumArg, (int)si.ShelfLifeType);
                }
                stock.BatchSerialRecorded = si.RecordNosOnGoodsReceived;
                stock.IncludeNosOnCountSheets = si.IncludeNosOnCountSheets;

                //Automatic Number Generation
                stock.AutomaticNumberGeneration = Utility.GetEnumText(InternalStockSDAO.GetAutoGenOptionEnumArg, (int)si.AutoGenerateOptionType);
                if (si.AutoGenerateOptionType != AutoGenerateOptionTypeEnum.None)
                {
                    stock.NextAvailableNumber = (int)si.AutoGenerateNextNumber; //Next avail. NO.
                    stock.AutoGeneratePadding = si.AutoGeneratePadding; //Padding to N placeholders
                    stock.AutoGeneratePrefix = si.AutoGeneratePrefix; //Optional ahead-of-time text
                    // A missing separator becomes an empty string; its Name matches the codes
                    // listed by GetAutoGenerateSeparatorCharacters.
                    stock.SepCharacter = (si.STKAutoGenerateSeparator != null ? si.STKAutoGenerateSeparator.Name : String.Empty); //Select from a list
                }
                else
                {
                    //Remove the traces...
                    stock.NextAvailableNumber = null;
                    // Without automatic numbering the number, padding and prefix are set to null;
                    // SepCharacter is not touched in this branch.
                    stock.AutoGeneratePadding = null; //Padding to N placeholders
                    stock.AutoGeneratePrefix = null; //Optional ahead-of-time text
                }
            }
        }

        /// <summary>
        /// Copies the spare fields one for one, except dates.
        /// </summary>
        private void PopulateSpareData(StockItem stockItem, StockDto stockDto)
        {
            var spareData = stockDto.SpareData;
            spareData.SpareBit1 = stockItem.SpareBit1;
            spareData.SpareBit2 = stockItem.SpareBit2;
            spareData.SpareBit3 = stockItem.SpareBit3;
            // DateTime.MinValue is taken to mean no date, so it is not copied and the DTO keeps
            // its own value.
            if (stockItem.SpareDate1 != DateTime.MinValue)
                spareData.SpareDate1 = stockItem.SpareDate1;
            if (stockItem.SpareDate2 != DateTime.MinValue)
                spareData.SpareDate2 = stockItem.SpareDate2;
            if (stockItem.SpareDate3 != DateTime.MinValue)
                spareData.SpareDate3 = stockItem.SpareDate3;
            spareData.SpareNumber1 = stockItem.SpareNumber1;
            spareData.SpareNumber2 = stockItem.SpareNumber2;
            spareData.SpareNumber3 = stockItem.SpareNumber3;
            spareData.SpareText1 = stockItem.SpareText1;
            spareData.SpareText2 = stockItem.SpareText2;
            spareData.SpareText3 = stockItem.SpareText3;
        }

        /// <summary>
        /// Virtual so a derived class can add or replace manufacturing fields; it is called only
        /// when a manufacturing record was found.
        /// </summary>
        protected virtual void PopulateManufacturingDetails(StockItem si, MseStockItem mseStockItem, StockDto stockDto)
        {
            var mseDetails = stockDto.ManufacturingDTO;
            mseDetails.BulkIssue = mseStockItem.BulkIssue ? "Y" : "N";
            mseDetails.CostHeading = mseStockItem.CostHeading.Name;
            mseDetails.ScrapPercent = mseStockItem.ScrapPercent;
            mseDetails.WorksOrderBatchMinQty = mseStockItem.WorksOrderBatchMinQty;
            //Default works order warehouse - valid for Bought & Stocked item type
            if (mseStockItem.BomStockItemType == BomStockItemType.Purchased || mseStockItem.BomStockItemType == BomStockItemType.Stocked)
            {
                mseDetails.DefaultWarehouse = mseStockItem.DefaultWorksOrderWarehouseItem.WarehouseName;
            }
            if (mseStockItem.BomStockItemType == BomStockItemType.Purchased)
            {
                // BuiltOrBought is set only for purchased items: a default make of true gives
                // Default Built, false gives Default Bought.
                stockDto.BuiltOrBought = mseStockItem.BuiltBoughtDefaultMake ? "Default Built" : "Default Bought";
            }
        }

        /// <summary>
        /// Copies all twenty analysis code fields, in order, with no mapping lookup.
        /// </summary>
        private void PopulateAnalysisCodes(StockDto stockDto, StockItem stockItem)
        {
            var analysisCodes = stockDto.AnalysisCodes;
            analysisCodes.AnalysisCode1 = stockItem.AnalysisCode1;
            analysisCodes.AnalysisCode2 = stockItem.AnalysisCode2;
            analysisCodes.AnalysisCode3 = stockItem.AnalysisCode3;
            analysisCodes.AnalysisCode4 = stockItem.AnalysisCode4;
            analysisCodes.AnalysisCode5 = stockItem.AnalysisCode5;
            analysisCodes.AnalysisCode6 = stockItem.AnalysisCode6;
            analysisCodes.AnalysisCode7 = stockItem.AnalysisCode7;
            analysisCodes.AnalysisCode8 = stockItem.AnalysisCode8;
            analysisCodes.AnalysisCode9 = stockItem.AnalysisCode9;
            analysisCodes.AnalysisCode10 = stockItem.AnalysisCode10;
            analysisCodes.AnalysisCode11 = stockItem.AnalysisCode11;
            analysisCodes.AnalysisCode12 = stockItem.AnalysisCode12;
            analysisCodes.AnalysisCode13 = stockItem.AnalysisCode13;
            analysisCodes.AnalysisCode14 = stockItem.AnalysisCode14;
            analysisCodes.AnalysisCode15 = stockItem.AnalysisCode15;
            analysisCodes.AnalysisCode16 = stockItem.AnalysisCode16;
            analysisCodes.AnalysisCode17 = stockItem.AnalysisCode17;
            analysisCodes.AnalysisCode18 = stockItem.AnalysisCode18;
            analysisCodes.AnalysisCode19 = stockItem.AnalysisCode19;
            analysisCodes.AnalysisCode20 = stockItem.AnalysisCode20;
        }

        private void PopulateMemo(StockItemMemoNote sageMemoObject, MemoDTO memoDto)
        {
            memoDto.MemoText = sageMemoObject.Note;
            memoDto.IsActive = sageMemoObject.IsActive ? "Y" : "N";
        }

        private void PopulateStockNominal(StockItemNominalCode stockNominalAccount, FinancialNominalAccountDTO nominalAccountDTO)
        {
            // Reference, cost centre and department come from the nominal specification, and the
            // description from the nominal code's name.
            nominalAccountDTO.AccountReference = stockNominalAccount.NominalCode.NominalSpecification.Reference;
            nominalAccountDTO.CostCentre = stockNominalAccount.NominalCode.NominalSpecification.CostCentre;
            nominalAccountDTO.Department = stockNominalAccount.NominalCode.NominalSpecification.Department;
            nominalAccountDTO.Description = stockNominalAccount.NominalCode.Name;
        }

        private void PopulateSupplier(SuppliersDTO supplier, StockItemSupplier stockItemSupplier)
        {
            supplier.AccountReference = stockItemSupplier.Supplier.Reference;
            supplier.ShortName = stockItemSupplier.Supplier.ShortName;
            supplier.AccountName = stockItemSupplier.Supplier.Name;
            supplier.LastOrderPrice = stockItemSupplier.LastBuyingPrice;
            supplier.LeadTime = stockItemSupplier.LeadTime;
            // An expiry date of DateTime.MinValue is taken to mean none and is not copied.
            DateTime datetimemin = DateTime.MinValue;
            if (!(datetimemin.Equals(stockItemSupplier.ListPriceExpiryDate)))
            {
                supplier.ListPriceExpiryDate = stockItemSupplier.ListPriceExpiryDate;
            }
            // The lead time unit is the enum text with EnumTimeUnit removed.
            supplier.LeadTimeUnit = this.GetEnumDescription(stockItemSupplier.LeadTimeUnit, "EnumTimeUnit");
            supplier.MinimumOrderQuantity = stockItemSupplier.MinimumOrderQuantity;
            supplier.UsualOrderQuantity = stockItemSupplier.UsualOrderQuantity;
            supplier.SupplierStockCode = stockItemSupplier.SupplierStockCode;
            supplier.SupplierListPrice = stockItemSupplier.ListPrice;
            supplier.IsPreferred = stockItemSupplier.Preferred ? "Y" : "N";
            // Only the two known pricing sources are written, using the names returned by
            // GetPricingSource; any other value leaves PriceSource unchanged.
            switch (stockItemSupplier.PricingSource)
            {
                case PricingSourceEnum.LastBuyingPrice:
                    supplier.PriceSource = "LastBuyingPrice";
                    break;
                case PricingSourceEnum.ListPrice:
                    supplier.PriceSource = "ListPrice";
                    break;
            }
            if (stockItemSupplier.CountryOfOrigin != null)
            {
                supplier.CountryOfOrigin = stockItemSupplier.CountryOfOrigin.Code;
            }
        }

        private void PopulateAlternative(AlternativeDto alternative, AlternativeItem alternativeItem)
        {
            alternative.AlternativeStockItemCode = alternativeItem.StockItemAlternative.Code;
            alternative.AlternativeStockItemName = alternativeItem.StockItemAlternative.Name;
            alternative.AlternativePreferred = alternativeItem.Preferred ? "Y" : "N";
        }

        /// <summary>
        /// Fills the given DTO or creates one when null; CreateDTOFromSageObject always passes
        /// null.
        /// </summary>
        private ItemSearchDTO PopulateSearchCategory(ItemSearchDTO searchDto, StockItemSearchCatVal searchCategory)
        {
            if (searchDto == null)
            {
                searchDto = new ItemSearchDTO();
            }
            searchDto.Category = searchCategory.SearchCategory.Name;
            searchDto.Value = searchCategory.SearchValue.Name;
            return searchDto;
        }

        protected void PopulateLocationWithBins(LocationStockDto location, WarehouseItem warehouseItem)
        {
            // Fills one warehouse location: its levels, its balances and its bins sorted by
            // allocation priority.
            location.Warehouse = warehouseItem.Warehouse.Name;
            location.MaximumLevel = (double)warehouseItem.MaximumLevel;
            location.MinimumLevel = (double)warehouseItem.MinimumLevel;
            location.ReorderLevel = (double)warehouseItem.ReorderLevel;

            WarehouseItemHolding WarehouseItemHolding = warehouseItem.Holding;
            location.StockBalanceDto.Allocated = (double)WarehouseItemHolding.QuantityAllocated;
            // Unlike the item-wide balance, free stock here is taken after reserved quantities are
            // subtracted.
            location.StockBalanceDto.FreeStock = WarehouseItemHolding.FreeStockAvailableLessReserved;
            location.StockBalanceDto.OnOrder = (double)WarehouseItemHolding.QuantityOnPOPOrder;
            location.StockBalanceDto.TotalInStock = (double)WarehouseItemHolding.QuantityInStock;

            List<BinDTO> sortedBinDto = new List<BinDTO>();
            foreach (BinItem bin in warehouseItem.Bins)
            {
                BinDTO dto = new BinDTO();
                this.PopulateBinDetails(bin, dto);
                sortedBinDto.Add(dto);
            }

            location.BinItems = new BinList();
            // Bins are sorted by ascending allocation priority; OrderBy keeps equal priorities in
            // the order Sage returned them, so bins with priorities 2, 1, 2 come out as the 1 then
            // both 2s in their original order.
            foreach (var binDto in sortedBinDto.OrderBy(x => x.AllocationPriority))
            {
                location.BinItems.Add(binDto);
            }
        }

        /// <summary>
        /// Fills the given bin DTO, or a new one when null, and returns it so callers can use
        /// either form.
        /// </summary>
        protected BinDTO PopulateBinDetails(BinItem binItem, BinDTO dto)
        {
            if (dto == null)
            {
                dto = new BinDTO();
            }

            BinItemHolding binItemHolding = binItem.Holding;
            dto.Bin = binItem.BinName;
            // The allocated quantity is written both to the bin itself and to its balance.
            dto.Allocated = (double)binItemHolding.QuantityAllocated;
            dto.AllocationPriority = binItem.AllocationPriority;
            var balance = dto.Balance;
            balance.Allocated = (double)binItemHolding.QuantityAllocated;
            balance.FreeStock = (double)binItemHolding.FreeStockAvailable;
            balance.QuantityInStock = (double)binItemHolding.QuantityInStock;
            balance.QuantityAllocatedSOP = binItemHolding.QuantityAllocatedSOP;
            balance.QuantityReserved = binItemHolding.QuantityReserved;
            return dto;
        }

        /// <summary>
        /// Removes every occurrence of replaceWith from the value's text; a value printing as
        /// EnumTimeUnitDays with EnumTimeUnit removed becomes Days.
        /// </summary>
        public string GetEnumDescription<T>(T value, string replaceWith)
        {
            return value.ToString().Replace(replaceWith, String.Empty);
        }

        /// <summary>
        /// Returns the first stock item whose code matches, or null when none does; any exception
        /// thrown by the query is also returned as null.
        /// </summary>
        public override object GetSageObjectForCode(string code)
        {
            try
            {
                StockItem item = new StockItem();
                Sage.ObjectStore.Query query = new Sage.ObjectStore.Query();
                query.Filters.Add(new Sage.ObjectStore.Filter("Code", code));
                return item.Find(query).First;
            }
            catch (Exception)
            {
                return null;
            }
        }

        public override Sage.ObjectStore.IMetaDataObjectCollection GetSageCollectionObject()
        {
            // The base class queries this collection when it needs every stock item.
            return new StockItems();
        }

        public List<CodeAndNameDTO> GetShelfLifeType()
        {
            // The entries come from the same enum argument PopulateBatchAndSerialNumberDetails
            // uses for ShelfLifeType, so listed codes match DTO values.
            return Utility.GetEnumForBrowse(InternalStockSDAO.GetShelfLifeEnumArg).ToList();
        }

        public List<CodeAndNameDTO> GetTraceableTypes()
        {
            // Every TraceableTypeEnum name is run through the same conversion as the DTO's
            // TraceableType, so listed codes match DTO values.
            return
                Enum.GetNames(typeof(TraceableTypeEnum))
                .Select(e => new CodeAndNameDTO(StockSDAO.ConvertTraceableToDTO(e), string.Empty))
                .ToList();
        }

        public List<CodeAndNameDTO> GetAutoGeneratedOptions()
        {
            return Utility.GetEnumForBrowse(InternalStockSDAO.GetAutoGenOptionEnumArg);
        }

        public List<CodeAndNameDTO> GetAutoGenerateSeparatorCharacters()
        {
            // Code is the separator's name, which PopulateBatchAndSerialNumberDetails stores in
            // SepCharacter, and Name is its name with its character for display.
            List<CodeAndNameDTO> characters = new List<CodeAndNameDTO>();
            STKAutoGenerateSeparators stkAutoGenerateSeparator = new STKAutoGenerateSeparators();
            foreach (STKAutoGenerateSeparator item in stkAutoGenerateSeparator)
            {
                characters.Add(new CodeAndNameDTO
                {
                    Code = item.Name,
                    Name = item.NameAndCharacter
                });
            }
            // The collection is disposed once the strings are copied out; the returned list holds
            // no Sage objects.
            stkAutoGenerateSeparator.Dispose();
            stkAutoGenerateSeparator = null;
            return characters;
        }

        public STKAutoGenerateSeparator ReadAutoGenerateSeparator(string SepCharacter)
        {
            // Looks up one separator by its name, the value a DTO carries in SepCharacter.
            STKAutoGenerateSeparators stkAutoGenerateSeparator = new STKAutoGenerateSeparators(); ;
            try
            {
                stkAutoGenerateSeparator.Query.Filters.Add(new Sage.ObjectStore.Filter("Name", SepCharacter));
                stkAutoGenerateSeparator.Find();
                if (!stkAutoGenerateSeparator.IsEmpty)
                {
                    // Returns the first match; the finally block still disposes the collection
                    // before the value reaches the caller.
                    return stkAutoGenerateSeparator[0];
                }
            }
            finally
            {
                stkAutoGenerateSeparator.Dispose();
                stkAutoGenerateSeparator = null;
            }
            // Reached only when no separator has that name.
            return null;
        }

        public bool ReadAutoGeneratedOption(string code, ref int value)
        {
            // Turns option text back into its enum number through the same argument used to
            // produce it; the bool and the value written into value both come from
            // Utility.GetEnumValue.
            return Utility.GetEnumValue(InternalStockSDAO.GetAutoGenOptionEnumArg, code, ref value);
        }

        public bool ReadShelfLifeType(string code, ref int value)
        {
            // The same text-to-number lookup for shelf life types, matching the text written into
            // ShelfLifeType.
            return Utility.GetEnumValue(InternalStockSDAO.GetShelfLifeEnumArg, code, ref value);
        }


    }
}
