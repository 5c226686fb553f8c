/*
 * Reads price-book reference data from Sage 200 business objects and returns it either as DTO
 * lists or as the Sage objects themselves. The list methods each create a new collection,
 * enumerate it and map each entry to a code/name pair, adding a currency name for price bands and
 * order value discounts. The lookup methods add equality filters to a collection's query, run
 * Find, and return the first match, the whole filtered collection, or null when nothing matched.
 * Every method builds its own collection, so calls share no state and need no particular order.
 */
using Prilelia.Sage200.Finance.Server;
using Sage.Accounting.Visitors;
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.PriceBook;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.DTO.Base;
using Sage.Accounting.Stock;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.PriceBook
{
    public class PriceBookSDAO : SageDAOBase, IPriceBookSDAO
    {
        public PriceBookSDAO(IDAOServiceAggregate daoServiceAggregate) : base(daoServiceAggregate)
        {
        }

        /// <summary>
        /// Each band becomes name, description and the name of its currency; Currency.Name is read
        /// with no null check, so every band must have a currency set.
        /// </summary>
        public List<PriceBandAndOrderDiscountDTO> GetPriceBands()
        {
            PriceBands priceBands = new PriceBands();
            return priceBands.Cast<PriceBand>().Select(priceBand =>
            {
                return new PriceBandAndOrderDiscountDTO(priceBand.Name, priceBand.Description, priceBand.Currency.Name);
            }).ToList();
        }

        /// <summary>
        /// Same mapping as GetPriceBands, so order value discounts and price bands share
        /// PriceBandAndOrderDiscountDTO: name, description, currency name.
        /// </summary>
        public List<PriceBandAndOrderDiscountDTO> GetOrderValueDiscounts()
        {
            OrderValueDiscounts orderValueDiscounts = new OrderValueDiscounts();

            return orderValueDiscounts.Cast<OrderValueDiscount>().Select(orderDiscount =>
            {
                return new PriceBandAndOrderDiscountDTO(orderDiscount.Name, orderDiscount.Description, orderDiscount.Currency.Name);
            }).ToList();
        }

        /// <summary>
        /// Discount groups are mapped with Name in the code slot and Description in the name slot
        /// of CodeAndNameDTO.
        /// </summary>
        public List<CodeAndNameDTO> GetCustomerDiscountGroups()
        {
            CustomerDiscountGroups customerDiscountGroups = new CustomerDiscountGroups();

            return customerDiscountGroups.Cast<CustomerDiscountGroup>().Select(discountGroup =>
            {
                return new CodeAndNameDTO(discountGroup.Name, discountGroup.Description);
            }).ToList();
        }

        /// <summary>
        /// Looks up through the StockItems string indexer; whatever that indexer gives for a code
        /// that does not exist is passed back unchanged.
        /// </summary>
        public StockItem GetStockItem(string stockItemName)
        {
            StockItems stockItems = new StockItems();
            return stockItems[stockItemName];
        }

        /// <summary>
        /// The discount object built here is never added to the query; the query filters on both
        /// the given product group and the name.
        /// </summary>
        public ProductGroupDiscount GetProductGroupDiscount(ProductGroup prGroup, string name)
        {
            ProductGroupDiscounts productGroupDiscounts = new ProductGroupDiscounts();
            ProductGroupDiscount productGroupDiscount = new ProductGroupDiscount();
            productGroupDiscount.ProductGroup = prGroup;
            // The group filter takes the ProductGroup object itself as its value against the
            // ProductGroupDbKey column; the name filter is added to the same query.
            productGroupDiscounts.Query.Filters.Add(new Filter("ProductGroupDbKey", prGroup));
            productGroupDiscounts.Query.Filters.Add(new Filter("Name", name));
            productGroupDiscounts.Query.Find();
            // Count is read after Query.Find; with no match the method returns null instead of
            // reading First.
            if (productGroupDiscounts.Count > 0)
            {
                return productGroupDiscounts.First;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// As with product groups, both the stock item passed in and the name filter the result.
        /// </summary>
        public StockItemDiscount GetStockItemDiscount(StockItem stItem, string name)
        {
            StockItemDiscounts stockItemDiscounts = new StockItemDiscounts();
            StockItemDiscount stockItemDiscount = new StockItemDiscount();
            stockItemDiscount.StockItem = stItem;
            // The stock item filter passes the StockItem object as the value of the StockItem
            // column, in the same way the product group lookup passes its group.
            stockItemDiscounts.Query.Filters.Add(new Filter("StockItem", stItem));
            stockItemDiscounts.Query.Filters.Add(new Filter("Name", name));
            stockItemDiscounts.Query.Find();

            // No match gives null, so callers must check the result before use.
            if (stockItemDiscounts.Count > 0)
            {
                return stockItemDiscounts.First;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Unlike discount groups, product groups fill the code slot with Code rather than Name.
        /// </summary>
        public List<CodeAndNameDTO> GetProductGroups()
        {
            ProductGroups productGroups = new ProductGroups();
            return productGroups.Cast<ProductGroup>().Select(productGroup =>
            {
                return new CodeAndNameDTO(productGroup.Code, productGroup.Description);
            }).ToList();
        }

        /// <summary>
        /// Every stock item is enumerated and mapped, so the list grows with the whole stock
        /// catalogue.
        /// </summary>
        public List<CodeAndNameDTO> GetStockItems()
        {
            StockItems stockItems = new StockItems();
            return stockItems.Cast<StockItem>().Select(stockItem =>
            {
                return new CodeAndNameDTO(stockItem.Code, stockItem.Description);
            }).ToList();
        }

        public List<string> GetDiscountTypes()
        {
            // Enum.GetNames returns the member names ordered by their underlying values, not by
            // declaration.
            return Enum.GetNames(typeof(DiscountTypeEnum)).ToList();
        }

        public CustomerDiscountGroup GetCustomerDiscountGroup(string custDiscountGrp)
        {
            CustomerDiscountGroups customerDiscountGroups = new CustomerDiscountGroups();
            // This lookup calls Find on the collection rather than Query.Find as the discount
            // lookups do.
            customerDiscountGroups.Query.Filters.Add(new Filter("Name", custDiscountGrp));
            customerDiscountGroups.Find();
            // Both branches give the same result: the first matching group, or null when First is
            // null.
            if (customerDiscountGroups.First != null)
            {
                return customerDiscountGroups.First;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Returns the filtered collection itself so callers can enumerate every discount for the
        /// group; an empty result gives null, not an empty collection.
        /// </summary>
        public ProductGroupDiscounts GetProductGroupDiscounts(ProductGroup prGroup)
        {
            ProductGroupDiscounts productGroupDiscounts = new ProductGroupDiscounts();
            productGroupDiscounts.Query.Filters.Add(new Filter("ProductGroupDbKey", prGroup));
            productGroupDiscounts.Query.Find();

            if (productGroupDiscounts.Count > 0)
            {
                return productGroupDiscounts;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Same contract as GetProductGroupDiscounts: all discounts for the stock item, or null
        /// when there are none.
        /// </summary>
        public StockItemDiscounts GetStockItemDiscounts(StockItem stItem)
        {
            StockItemDiscounts stockItemDiscounts = new StockItemDiscounts();
            stockItemDiscounts.Query.Filters.Add(new Filter("StockItem", stItem));
            stockItemDiscounts.Query.Find();

            if (stockItemDiscounts.Count > 0)
            {
                return stockItemDiscounts;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Counts the quantity breaks of the first discount with the given name; 0 when no discount
        /// matches.
        /// </summary>
        public int CountForQuantityBreakDown(string discountName, string type)
        {
            int qtyCount = 0;

            // Only the exact string "P" selects product group discounts; any other value,
            // including null or "p", falls through to stock item discounts.
            if (type == "P")
            {
                ProductGroupDiscounts productGroupDiscount = new ProductGroupDiscounts();
                // Only the name is filtered here, not the group, so when several groups have a
                // discount with this name the first one found decides the count.
                productGroupDiscount.Query.Filters.Add(new Filter("Name", discountName));
                productGroupDiscount.Query.Find();

                if (productGroupDiscount.First != null)
                {
                    qtyCount = productGroupDiscount.First.QuantityBreaks.Count;
                }
            }
            else
            {
                StockItemDiscounts stockItemDiscount = new StockItemDiscounts();
                stockItemDiscount.Query.Filters.Add(new Filter("Name", discountName));
                // As with product groups, only the name filters, so a name shared by several stock
                // items counts the breaks of the first match.
                stockItemDiscount.Query.Find();

                if (stockItemDiscount.First != null)
                {
                    qtyCount = stockItemDiscount.First.QuantityBreaks.Count;
                }
            }

            return qtyCount;
        }
    }
}
