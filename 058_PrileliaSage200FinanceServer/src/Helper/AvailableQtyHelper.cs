using System;
using Sage.Accounting.Stock;
using Sage.Accounting.Stock.Views;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.Helper
{
    /// <summary>
    /// Reads the free quantity of a stock item in a bin of a warehouse.
    /// </summary>
    public class AvailableQtyHelper : IDisposable
    {
        private BinItemWarehouseViews _binItems;

        /// <summary>
        /// The quantity in stock less the quantity allocated; zero when the item has no such bin.
        /// </summary>
        public decimal GetAvailableQuantity(StockItem stockItem, string warehouse, string bin)
        {
            _binItems = new BinItemWarehouseViews();
            _binItems.Query.Filters.Add(new Filter(BinItemWarehouseView.ItemDbKeyField, stockItem));
            _binItems.Query.Filters.Add(new Filter(Warehouse.NameField, warehouse));
            _binItems.Query.Filters.Add(new Filter(BinItemWarehouseView.BinNameField, bin));
            _binItems.Find();
            return _binItems.IsEmpty ? decimal.Zero : _binItems.First.BinItem.Holding.FreeStockAvailable;
        }

        public void Dispose()
        {
            _binItems?.Dispose();
            _binItems = null;
        }
    }
}
