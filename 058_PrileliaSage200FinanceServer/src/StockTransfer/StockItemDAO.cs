/*
 * Looks up stock items for the stock-transfer screens and reports their bin holdings, unit of
 * measure and traceable type through the Sage 200 object store. GetStockItems first calls
 * CheckExists to validate the source warehouse and bin. It then narrows StockItems with inner
 * joins through BinItem, WarehouseItem and Warehouse, removes duplicates by code, and maps the
 * rows to DTOs. PopulateStats runs twice, once for the source location and once for the
 * destination, adding allocated and free quantities per item. The per-item queries run only when
 * the result is materialised by ToList.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.Stock;
using Sage.Accounting.Stock.Views;
using Sage.ObjectStore;
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Sage200.Finance.Server.StockTransfer
{
    public class StockItemDAO : SageDAOBase, IStockItemDAO
    {
        public StockItemDAO(IDAOServiceAggregate daoServiceAggregate) : base(daoServiceAggregate)
        {

        }

        /// <summary>
        /// Throws when no warehouse has the given name. The bin is checked only when a non-blank
        /// bin name is passed, and it must exist within that same warehouse.
        /// </summary>
        private void CheckExists(string warehouseName, string binName)
        {
            PersistentObjectCollection warehouses = new Warehouses();
            warehouses.Query.Filters.Add(new Filter(Warehouse.NameField.ToString(), warehouseName));
            if (warehouses.IsEmpty)
            {
                throw new Exception($"Invalid warehouse: {warehouseName}");
            }

            if (!string.IsNullOrWhiteSpace(binName))
            {
                PersistentObjectCollection bins = new BinItemWarehouseViews();
                bins.Query.Filters.Add(new Filter(Warehouse.NameField.ToString(), warehouseName));
                bins.Query.Filters.Add(new Filter(BinItemWarehouseView.BinNameField.ToString(), binName));

                if (bins.IsEmpty)
                {
                    throw new Exception($"Invalid Bin:{binName}");
                }
            }
        }
     

        /// <summary>
        /// Returns the items untouched only when the warehouse or bin is null; an empty or blank
        /// string still runs the lookup. The Select is lazy, so one BinItems query per DTO runs
        /// each time the sequence is enumerated. An item with no matching bin keeps null
        /// statistics. When several bins match, the first result supplies the values.
        /// </summary>
        private IEnumerable<StockItemBrowseDTO> PopulateStats(IEnumerable<StockItemBrowseDTO> items, string warehouseName, string bin, Action<StockItemBrowseDTO, decimal?, decimal?> setStats)
        {
            if (warehouseName == null || bin == null)
            {
                return items;
            }

            return items.Select(dto =>
            {
                BinItems binItems = new BinItems();
                List<Join> tables = new List<string> { "BinItem,WarehouseItem,WarehouseItemID,WarehouseItemID", "WarehouseItem,Warehouse,WarehouseID,WarehouseID" }.Select(str =>
                {
                    var sections = str.Split(',');
                    return new Join(sections[0], sections[1], sections[2], sections[3]) { Type = Sage.Common.Data.JoinType.Inner };
                }).ToList();

                // The warehouse-name filter sits on the WarehouseItem-to-Warehouse join, so only
                // bins in that warehouse are considered.
                tables[1].Filters.Add(new Filter("[Warehouse].[Name]", warehouseName));

                foreach (Join t in tables)
                {
                    binItems.Joins.Add(t);
                }

                binItems.Query.Filters.Add(new Filter(BinItem.BinNameField.ToString(), bin));
                binItems.Query.Filters.Add(new Filter("ItemID", dto.StockItemId));

                if (binItems.IsEmpty)
                {
                    return dto;
                }

                BinItem binItem = binItems.First;
                // The callback receives the allocated quantity first and the free stock, net of
                // reservations, second.
                setStats(dto, binItem.Holding.QuantityAllocated, binItem.Holding.FreeStockAvailableLessReserved);
                return dto;
            });
        }

        public TimeSpan TimeTaken { get; set; }

        /// <summary>
        /// If fromWarehouse is blank, no joins are added and every stock item is returned.
        /// Otherwise only items held in a bin of that warehouse are returned, and also in fromBin
        /// when it is given.
        /// </summary>
        public List<StockItemBrowseDTO> GetStockItems(string fromWarehouse, string fromBin, string toWarehouse, string toBin)
        {
            PersistentObjectCollection stockItems = new StockItems();

            if (!string.IsNullOrWhiteSpace(fromWarehouse))
            {
                CheckExists(fromWarehouse, fromBin);                
                //join BinItem, StockItem, WarehouseItem, Warehouse 
                List<Join> joins = new List<string>
                {   "BinItem,StockItem,ItemID,ItemID",
                    "BinItem,WarehouseItem,WarehouseItemID,WarehouseItemID",
                    "WarehouseItem,Warehouse,WarehouseID,WarehouseID"

                }.Select(str =>
                {
                    var sections = str.Split(',');
                    return new Join(sections[0], sections[1], sections[2], sections[3]) { Type = Sage.Common.Data.JoinType.Inner };
                }).ToList();

                if (!string.IsNullOrWhiteSpace(fromBin))
                {
                    // The bin filter is attached to the BinItem-to-StockItem join. Without a bin,
                    // each bin holding the item yields a row.
                    joins[0].Filters.Add(new Filter(BinItem.BinNameField.ToString(), fromBin));
                }

                joins[2].Filters.Add(new Filter("[Warehouse].[Name]", fromWarehouse));

                foreach (Join j in joins)
                {
                    stockItems.Joins.Add(j);
                }

                stockItems.Find();
            }

            stockItems.Query.Sorts.Add(new Sort(StockItem.CodeField.ToString()));

            IEnumerable<StockItemBrowseDTO> results = stockItems.Cast<StockItem>()
                .Select(item =>
                {
                    return item;

                })
                .Distinct(new StockEqualityComparer())
                .Select(item => new StockItemBrowseDTO
                {
                    StockItemId = Conversions.ToLong(item.PrimaryKey.Value),
                    StockCode = item.Code,
                    StockName = item.Name                   
                });

            results = PopulateStats(results, fromWarehouse, fromBin, (dto, all, free) =>
            {
                dto.FromAllocatedStock = all;
                dto.FromFreeStock = free;
            });

            // Chained onto the source pass, so a single enumeration fills both the source and
            // destination figures on the same DTO.
            results = PopulateStats(results, toWarehouse, toBin, (dto, all, free) =>
            {
                dto.ToAllocatedStock = all;
                dto.ToFreeStock = free;
            });

            return results.ToList();
        
        }

        /// <summary>
        /// Reads the item by primary key and turns the store's not-found exception into a plain
        /// Exception that names the key.
        /// </summary>
        public string GetStockUnit(long stockItemPrimaryKey)
        {   
            StockItem stockItem = new StockItem();
            stockItem.PrimaryKey.Value = stockItemPrimaryKey;
            try
            {
                stockItem.Read();
            }
            catch (ObjectNotFoundException)
            {
                throw new Exception("No stock item found with key " + stockItemPrimaryKey);            
            }

            return stockItem.StockUnitOfMeasure.Unit.Name;
        }

        /// <summary>
        /// The StockItems indexer signals an unknown code with ArgumentOutOfRangeException, which
        /// is rethrown here with the code in the message.
        /// </summary>
        public TraceableType GetTraceableType(string stockCode)
        {
            StockItem stockItem;
            try
            {
                stockItem = new StockItems()[stockCode];                
            }
            catch (ArgumentOutOfRangeException) 
            {
                throw new Exception("No stock item found with code " + stockCode);          
            }

            switch(stockItem.TraceableType)
            {
                case TraceableTypeEnum.TRACEABLE_TYPE_BATCH:
                    return TraceableType.Batch;
                case TraceableTypeEnum.TRACEABLE_TYPE_SERIAL:
                    return TraceableType.SerialNo;
                case TraceableTypeEnum.TRACEABLE_TYPE_NONTRACEABLE:
                    return TraceableType.None;
                // Any enum value other than batch or non-traceable maps to SerialNo.
                default:
                    return TraceableType.SerialNo;
            }
        }

        /// <summary>
        /// Treats two stock items as equal when their codes match, with a null code counted as an
        /// empty string. Two null items are equal, but a null and a non-null item are not.
        /// </summary>
        public class StockEqualityComparer : IEqualityComparer<StockItem>
        {
            public bool Equals(StockItem x, StockItem y)
            {
                if(x == null && y == null)
                {
                    return true;
                }

                if(x == null || y == null)
                {
                    return false;
                }

                return (x.Code ?? "") == (y.Code ?? "");
            }

            public int GetHashCode(StockItem obj)
            {
                return  obj.Code.GetHashCode();
            }
        }
    }
}
