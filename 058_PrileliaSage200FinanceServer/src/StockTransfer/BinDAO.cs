/*
 * Lists stock bins as browse DTOs, narrowed by warehouse, stock code, both or neither. The public
 * GetBins validates the warehouse and then picks one of four paths. These are all bins, one
 * warehouse's bins, bins across the warehouses holding a stock code, or one stock item's bins in
 * one warehouse with allocated and free quantities. The stock-code path asks the injected
 * warehouse DAO for the item's warehouses and calls the public GetBins for each. Every path ends
 * in Sanitize, which drops duplicate warehouse/bin pairs and sorts by warehouse, then bin name.
 */
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.StockTransfer;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.Stock;
using Sage.Accounting.Stock.Views;
using Sage.ObjectStore;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Sage200.Finance.Server.StockTransfer
{
    public class BinDAO : SageDAOBase, IBinDAO
    {
        private readonly IWarehouseDAO _warehouseDAO;

        public BinDAO(IDAOServiceAggregate daoServiceAggregate, IWarehouseDAO warehouseDAO) : base(daoServiceAggregate)
        {
            _warehouseDAO = warehouseDAO ?? throw new ArgumentNullException(nameof(warehouseDAO));
        }

        /// <summary>
        /// Duplicates are judged by BinComparer, so two rows for warehouse "A", bin "B1" collapse
        /// into one. The result is then ordered by warehouse, then name.
        /// </summary>
        private List<BinBrowseDTO> Sanitize(IEnumerable<BinBrowseDTO> dtos)
            => dtos.Distinct(new BinComparer()).OrderBy(dto => dto.Warehouse).ThenBy(dto => dto.Name).ToList();

        /// <summary>
        /// Throws when the view has no rows for the name, so a warehouse without bins is an error
        /// here. Quantities stay at their defaults on this path.
        /// </summary>
        private List<BinBrowseDTO> GetBins(string warehouseName)
        {
            var view = new BinItemWarehouseViews();
            view.Query.Filters.Add(new Filter("Name", warehouseName));
            if (view.IsEmpty)
            {
                throw new Exception("Bins not found for: '" + warehouseName + "'");
            }
            return Sanitize(view.Cast<BinItemWarehouseView>().Select(bw =>
                new BinBrowseDTO
                {
                    Name = bw.BinName,
                    Warehouse = warehouseName
                }));
        }
        /// <summary>
        /// A warehouse is valid when at least one warehouse has exactly this name.
        /// </summary>
        private bool ValidWarehouse(string warehouseName)
        {
            var items = new Warehouses();
            items.Query.Filters.Add(new Filter("Name", warehouseName));
            return !items.IsEmpty;
        }

        public List<BinBrowseDTO> GetBins(string warehouseName, string stockCode)
        {
            // Null, empty or whitespace-only values count as not specified.
            var warehouseSpecified = !string.IsNullOrWhiteSpace(warehouseName);
            var stockCodeSpecified = !string.IsNullOrWhiteSpace(stockCode);
            // The warehouse is checked before dispatch, so an invalid name fails whether or not a
            // stock code is given.
            if (warehouseSpecified && !ValidWarehouse(warehouseName)) {
                throw new Exception("Invalid warehouse: '" + warehouseName + "'");
            }
            if (!warehouseSpecified && !stockCodeSpecified)
            {
                return GetBins();
            }
            if (warehouseSpecified && !stockCodeSpecified)
            {
                return GetBins(warehouseName);
            }
            if (!warehouseSpecified && stockCodeSpecified)
            {
                return GetBinsForStockCode(stockCode);
            }
            // Both warehouse and stock code are given: take the item's bin locations in that
            // warehouse.
            var items = new StockItems();
            items.Query.Filters.Add(new Filter("Code", stockCode));
            if (items.IsEmpty)
            {
                throw new Exception("Invalid stock code: '" + stockCode + "'");
            }
            // Locations are treated as BinItems. Their warehouse names are compared with null
            // treated as an empty string.
            var whItems = items.First.Locations;
            return Sanitize(
                    whItems.Cast<BinItem>()
                    .Where(bin => (((PersistentWarehouse)bin.Warehouse).Name ?? "") == (warehouseName ?? ""))
                    .OrderBy(bin => bin.BinName)
                    .Select(bin =>
                        new BinBrowseDTO
                        {
                            Name = bin.BinName,
                            Warehouse = warehouseName,
                            AllocatedStock = bin.Holding.QuantityAllocated,
                            FreeStock = bin.Holding.FreeStockAvailableLessReserved
                        }
                    ));
        }

        /// <summary>
        /// Every bin in every warehouse, each row keeping its own warehouse name.
        /// </summary>
        private List<BinBrowseDTO> GetBins() => Sanitize(
                new BinItemWarehouseViews().Cast<BinItemWarehouseView>().Select(bw =>
                    new BinBrowseDTO
                    {
                        Name = bw.BinName,
                        Warehouse = bw.Name
                    }));

        /// <summary>
        /// Each warehouse entry's Name goes back into the public GetBins with the stock code,
        /// reaching the both-specified path. Sanitize then merges the per-warehouse lists.
        /// </summary>
        private List<BinBrowseDTO> GetBinsForStockCode(string stockCode)
            => Sanitize(_warehouseDAO.Warehouses(stockCode).SelectMany(w => GetBins(w.Name, stockCode)));

        /// <summary>
        /// Two bins are equal when warehouse and name match, with null treated as empty, and two
        /// null DTOs are equal.
        /// </summary>
        public class BinComparer : IEqualityComparer<BinBrowseDTO>
        {
            public bool Equals(BinBrowseDTO x, BinBrowseDTO y)
            {
                if (x == null && y == null) return true;
                if (x == null || y == null) return false;
                return (x.Warehouse ?? "") == (y.Warehouse ?? "") && (x.Name ?? "") == (y.Name ?? "");
            }

            /// <summary>
            /// Concatenation treats null as empty, so pairs that Equals finds equal always hash
            /// alike. ("A","B1") and ("AB","1") share a hash but are not equal, which the contract
            /// allows.
            /// </summary>
            public int GetHashCode(BinBrowseDTO obj)
                => (obj.Warehouse + obj.Name).GetHashCode();
        }
    }
}
