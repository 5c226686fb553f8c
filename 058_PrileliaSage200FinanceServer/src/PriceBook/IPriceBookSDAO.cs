/*
 * Price book data access lists product groups, stock items, customer discount groups, price bands
 * and order value discounts. It also returns the discount objects attached to a Sage product group
 * or stock item. The discount getters take a Sage object that has already been fetched, so the
 * object is fetched first, for example GetStockItem's result passed to GetStockItemDiscounts.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.PriceBook;
using Sage.Accounting.Stock;
namespace Prilelia.Sage200.Finance.Server.PriceBook
{
    public interface IPriceBookSDAO : ISageBaseDAO
    {
        List<CodeAndNameDTO> GetProductGroups();
        ProductGroupDiscounts GetProductGroupDiscounts(ProductGroup prGroup);
        ProductGroupDiscount GetProductGroupDiscount(ProductGroup prGroup, string name);
        List<CodeAndNameDTO> GetStockItems();
        StockItem GetStockItem(string stockItemName);
        StockItemDiscounts GetStockItemDiscounts(StockItem stItem);
        StockItemDiscount GetStockItemDiscount(StockItem stItem, string name);
        List<CodeAndNameDTO> GetCustomerDiscountGroups();
        CustomerDiscountGroup GetCustomerDiscountGroup(string custDiscountGrp);
        List<string> GetDiscountTypes();
        List<PriceBandAndOrderDiscountDTO> GetPriceBands();
        List<PriceBandAndOrderDiscountDTO> GetOrderValueDiscounts();
        /// <summary>
        /// Returns a count, keyed by a discount name and a type passed as plain strings.
        /// </summary>
        int CountForQuantityBreakDown(string discountName, string type);
    }
}
