/*
 * Looks up warehouses in Sage and returns them either as code/name pairs or as Sage objects. The
 * list methods use the warehouse name as the code and the description as the name. Given a stock
 * code, the list is narrowed to the warehouses that hold that item, with free stock appended to
 * each name. Single lookups find a warehouse by name, optionally through a company-level cache
 * keyed by that name, or find a stock item's warehouse entry by matching names from a view.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.Stock;
using Sage.ObjectStore;
using Sage.Accounting.Stock.Views;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;

namespace Prilelia.Sage200.Finance.Server.Stock
{
    public class WarehouseSDAO : SageDAOBase, IWarehouseSDAO
    {
        public WarehouseSDAO(IDAOServiceAggregate daoServiceAggregate) : base(daoServiceAggregate)
        {
        }

        public List<CodeAndNameDTO> Warehouses()
        {
            return new Warehouses().Cast<Warehouse>()
                .Select(w => { return new CodeAndNameDTO(w.Name, w.Description); })
                .ToList();
        }

        /// <summary>
        /// A null or empty stock code falls back to the full list, as in the parameterless
        /// overload.
        /// </summary>
        public List<CodeAndNameDTO> Warehouses(string stockCode)
        {
            List<CodeAndNameDTO> ret;
            if (!string.IsNullOrEmpty(stockCode))
            {
                // ToList runs inside the using block, so the list is complete before the
                // collection is disposed.
                using (var stocks = new StockItems())
                {
                    stocks.Query.Filters.Add(new Filter("Code", stockCode));
                    // An unknown code throws rather than returning an empty list.
                    if (stocks.IsEmpty)
                    {
                        throw new Exception($"Invalid stock code: '{stockCode}'");
                    }
                    // The name reads like "Main - Free stock(12)": the description, then the free
                    // stock available in that warehouse.
                    ret =  stocks.First.Warehouses.Cast<WarehouseItem>()
                        .Select(warehouse => 
                            new CodeAndNameDTO(warehouse.Warehouse.Name, 
                                warehouse.Warehouse.Description+$" - Free stock({warehouse.Holding.FreeStockAvailable})")).ToList();
                }
            }
            else
            {
                ret = new Warehouses().Cast<Warehouse>()
                    .Select(w => { return new CodeAndNameDTO(w.Name, w.Description); })
                    .ToList();
            }
            return ret;
        }

        /// <summary>
        /// Filters on Name because the name serves as the warehouse code. Returns null when nothing
        /// matches.
        /// </summary>
        public Warehouse FindWarehouse(string warehouseCode)
        {
            var whs = new Warehouses();
            whs.Query.Filters.Add(new Filter("Name", warehouseCode));
            whs.Find();
            if(whs.IsEmpty) return null;
            return whs.First;
        }

        public Warehouse FindWarehouse(string warehouseCode, ICacheManager cacheManager)
        {
            var wasCached = false;

            // On a cache miss, the cache manager calls FindWarehouse(string) with the code. A
            // cached or found null comes back as a null Warehouse.
            var whs = cacheManager.GetCacheItem(CacheLevel.CompanyLevel, "Warehouse", warehouseCode,
                new Func<string, object>(FindWarehouse), ref wasCached);

            return (Warehouse) whs;
        }
        /// <summary>
        /// Views are filtered by stock item. Warehouse names are compared after trimming both sides
        /// so padding does not block a match. The first match is returned, or null if none matches.
        /// </summary>
        public WarehouseItem FindWarehouse(string warehouse, StockItem stockItem)
        {
            var whView = new WarehouseStockItemViews(); 

            whView.Query.Filters.Add(new Filter("Item", stockItem));
            
            foreach (WarehouseStockItemView item in whView)
            {
                if (item.WarehouseName.Trim() == warehouse.Trim())
                {
                    return item.WarehouseItem;
                }
            }

            return null;
        }

        /// <summary>
        /// The interface member forwards to the stock-item overload of FindWarehouse.
        /// </summary>
        WarehouseItem IWarehouseSDAO.FindWarehouseByStockItem(string warehouse, StockItem stockItem)
        {
            return this.FindWarehouse(warehouse, stockItem);
        }
    }
}
