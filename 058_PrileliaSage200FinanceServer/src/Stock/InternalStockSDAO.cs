/*
 * Base class for stock data-access objects that read Sage stock records and turn them into DTOs.
 * Helpers load product groups and units as code/name pairs and copy a stock item's fields into a
 * browse DTO. Two further helpers build stock item collections: one sorted by code, the other
 * filtered to one code and searched. Static getters create one EnumFilterArg per enum type on
 * first request and hand the same object to every later caller, across all instances and
 * subclasses.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.Stock;
using Sage.ObjectStore;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Types;

namespace Prilelia.Sage200.Finance.Server.Stock
{
    public abstract class InternalStockSDAO : SageDAOBase
    {
        protected InternalStockSDAO(IDAOServiceAggregate daoServiceAggregate) : base(daoServiceAggregate)
        {
            
        }
        /// <summary>
        /// Each product group maps to its code plus its description.
        /// </summary>
        protected List<CodeAndNameDTO> PopulateProductGroups()
        {
            return ((PersistentObjectCollection)new ProductGroups())
                .GetList().Cast<ProductGroup>()
                .Select(p => { return new CodeAndNameDTO(p.Code, p.Description); })
                .ToList();
        }
        /// <summary>
        /// Units carry no separate code here, so the unit name fills both halves of each pair.
        /// </summary>
        protected List<CodeAndNameDTO> PopulateStockUnits()
        {
            return ((PersistentObjectCollection)new Units())
                .GetList().Cast<Unit>()
                .Select(st => { return new CodeAndNameDTO(st.Name, st.Name); })
                .ToList();
        }
        /// <summary>
        /// Fills the passed DTO in place and returns that same object, so an overriding subclass
        /// can call this and then add fields.
        /// </summary>
        protected internal virtual StockBrowseDTO PopulateStockItem(StockItem stockItem, StockBrowseDTO stockDTO, bool includeDetals)
        {
            stockDTO.Code = stockItem.Code;
            stockDTO.Name = stockItem.Name;
            stockDTO.ProductGroupCode = stockItem.ProductGroup.Code;

            // Unit cost depends on the costing method. FIFO, no stock control and weighted use the
            // average buying price, and standard uses the standard cost. Any other value leaves
            // UnitCost as it already was in the passed DTO.
            switch (stockItem.CostingMethod)
            {
                case CostingMethodTypeEnum.FIFO:
                case CostingMethodTypeEnum.NoStockControl:
                case CostingMethodTypeEnum.Weighted:
                    stockDTO.UnitCost = stockItem.AverageBuyingPrice;
                    break;
                case CostingMethodTypeEnum.Standard:
                    stockDTO.UnitCost = stockItem.StandardCost;
                    break;
            }
            
            stockDTO.Unit = stockItem.BaseUnitName;
            stockDTO.FreeStock = stockItem.FreeStockQuantity;
            stockDTO.StockItemDescription = stockItem.Description;

            // The enum member's name with "EnumFulfilment" removed, so a member named
            // EnumFulfilmentX becomes "X". If the value has no named member, GetName returns null
            // and the Replace call throws.
            stockDTO.Fulfilment = Enum.GetName(typeof(SOPOrderFulfilmentMethodEnum),
                stockItem.SOPOrderFulfilmentMethod).Replace("EnumFulfilment", string.Empty);

            stockDTO.DefaultTaxCode = stockItem.TaxCode.Name;
            stockDTO.DefaultTaxCodeShort = stockItem.TaxCode.Code;

            return stockDTO;
        }

        /// <summary>
        /// Only sets a sort on Code. Unlike FilterStock, it does not call Find, which leaves
        /// running the query to the caller.
        /// </summary>
        protected internal virtual StockItems FilterStocks()
        {
            var stocks = new StockItems();
            stocks.Query.Sorts.Add(new Sort("Code", true));
            return stocks;
        }

        /// <summary>
        /// Filters on an exact Code and runs Find before returning. An unknown code gives back a
        /// collection with no match, which callers must check.
        /// </summary>
        protected internal virtual StockItems FilterStock(string stockCode)
        {
            var stocks = new StockItems();
            stocks.Query.Filters.Add(new Sage.ObjectStore.Filter("Code", stockCode));
            stocks.Find();
            return stocks;
        }
        private static EnumFilterArg _shelfLifeEnumArg;
        /// <summary>
        /// Built on the first call and cached in the static field for every later call.
        /// </summary>
        public static EnumFilterArg GetShelfLifeEnumArg()
        {
            if (_shelfLifeEnumArg == null)
            {
                _shelfLifeEnumArg = new EnumFilterArg(typeof(TimeUnitEnum), new[] { "(", ")" }, true, typeof(TimeUnitEnum));
            }
            return _shelfLifeEnumArg;
        }
        private static EnumFilterArg _autoGenOptionEnumArg;
        public static EnumFilterArg GetAutoGenOptionEnumArg()
        {
            if (_autoGenOptionEnumArg == null)
            {
                // Unlike the shelf-life argument, no boolean flag is passed here.
                _autoGenOptionEnumArg = new EnumFilterArg(typeof(AutoGenerateOptionTypeEnum),
                    new[] { "Enum", "EnumGenerateUsing" }, typeof(AutoGenerateOptionTypeEnum));
            }
            return _autoGenOptionEnumArg;
        }
        private static EnumFilterArg _costingMehodEnumArg;
        public static EnumFilterArg GetCostingMethodEnumArgs()
        {
            if (_costingMehodEnumArg == null)
            {
                _costingMehodEnumArg = new EnumFilterArg(typeof(CostingMethodTypeEnum),
                    new[] { "EnumCostingMethodType" }, typeof(CostingMethodTypeEnum));
            }
            return _costingMehodEnumArg;
        }
    }
}
