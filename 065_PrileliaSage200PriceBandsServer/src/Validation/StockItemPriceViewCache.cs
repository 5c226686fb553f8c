/*
 * Holds Sage stock item price views for one price band, keyed by stock code. One query loads them,
 * requiring both the code-in-list filter and the band filter. CreatePricesCache replaces the
 * dictionary with that query's rows. GetPrice returns null for a code that is not held. Reset and
 * DestroyCache dispose each held view and start empty.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.PriceBook;
using Sage.Accounting.PriceBook.Views;
using Sage.Common.Expressions;
using Sage.ObjectStore;
using LogicalOperator = Sage.Common.Data.LogicalOperator;

namespace Prilelia.Sage200.PriceBands.Server.Validation
{
    public class StockItemPriceViewCache : IReset
    {
        public void Reset()
        {
            DestroyCache();
        }
        public void CreatePricesCache(string[] codes, Sage.Accounting.PriceBook.PriceBand sagePriceBand)
        {
            var inFilter = InFilter.CreateNew("Code", InOperator.In, codes);
            var priceLines = new StockItemStockItemPriceViews();
            // And makes both filters apply, so only prices of the given codes in this band come
            // back.
            priceLines.Query.Filters.LogicalOperator = LogicalOperator.And;
            priceLines.Query.Filters.Add(inFilter);
            priceLines.Query.Filters.Add(new Filter("PriceBandID", sagePriceBand));
            // A new dictionary per call means only the codes from this query can be found.
            _sageStockItemPriceCache = new Dictionary<string, StockItemStockItemPriceView>();
            foreach (var priceView in priceLines)
            {
                // Dictionary.Add throws ArgumentException if the query returns two views with the
                // same Code.
                _sageStockItemPriceCache.Add(priceView.Code, priceView);
            }
            priceLines.Dispose();
        }

        public StockItemStockItemPriceView GetPrice(string code)
        {
            StockItemStockItemPriceView price = null;
            // A missing code gives null rather than throwing, unlike
            // ExistingStockItemCache.GetStockView.
            if (!_sageStockItemPriceCache.TryGetValue(code, out price))
            {
                return null;
            }
            return price; 
        }

        public void DestroyCache()
        {
            foreach (var price in _sageStockItemPriceCache)
            {
                price.Value.Dispose();
            }
            _sageStockItemPriceCache = new Dictionary<string, StockItemStockItemPriceView>();
        }

        private Dictionary<string, StockItemStockItemPriceView> _sageStockItemPriceCache = 
            new Dictionary<string, StockItemStockItemPriceView>();
    }
}
