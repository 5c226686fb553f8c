/*
 * Keeps Sage stock item views keyed by stock code, so many codes can be checked after one batched
 * query. AddToCache loads the views whose Code is in the given array and marks the cache
 * initialised. CheckExists and GetStockView then read the dictionary, and Reset disposes every
 * held view and starts empty.
 */
using System.Collections.Generic;
using Sage.Common.Expressions;
using Sage.MMS.View.Data.Stock;
using Sage.ObjectStore;

namespace Prilelia.Sage200.PriceBands.Server.Validation
{
    public class ExistingStockItemCache
    {
        public bool IsInitialised { get; set; }

        public void Reset()
        {
            foreach (var stockView in _stockItemsViewCache)
            {
                stockView.Value.Dispose();
            }

            _stockItemsViewCache = new Dictionary<string, StockItemsView>();
            IsInitialised = false;
        }
        
        public bool AddToCache(string[] codes, int checkCount)
        {
            var stockViews = new StockItemsViews();
            stockViews.Query.Filters.Add(InFilter.CreateNew("Code", InOperator.In, codes));
            foreach (var view in stockViews)
            {
                // A code already cached keeps its earlier view, so repeated calls only add codes
                // not yet held.
                if (!_stockItemsViewCache.ContainsKey(view.Code))
                {
                    _stockItemsViewCache.Add(view.Code, view);
                }
            }
            stockViews.Dispose();
            IsInitialised = true;
            return true;
        }
        
        public bool CheckExists(string code)
        {
            return _stockItemsViewCache.ContainsKey(code);
        }

        public StockItemsView GetStockView(string code)
        {
            // Throws KeyNotFoundException for a code that is not cached, so call CheckExists
            // first.
            return _stockItemsViewCache[code];
        }

        private Dictionary<string, StockItemsView> _stockItemsViewCache =
            new Dictionary<string, StockItemsView>();
    }
}
