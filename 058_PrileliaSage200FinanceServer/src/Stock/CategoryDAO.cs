namespace Prilelia.Sage200.Finance.Server.Stock
{
    using System;
    using System.Collections.Generic;
    using Prilelia.API.Types;
    using Prilelia.Sage200.Types.DAO;
    using DTO.Base;
    using Sage.Accounting.Stock;
    using Sage.Accounting.Stock.Views;
    using Types.Stock;
    using Prilelia.Sage200.Server.Core;
    using DTO.Base.Interfaces;
    using Types;
    /// <summary>
    /// Class implementing the category methods.
    /// </summary>
    public class CategoryDAO : SageDAOBase, ICategoryDAO
    {
        /// <summary>
        /// The stock SDAO instance.
        /// </summary>
        private IStockSDAO _stockSDAO;

        /// <summary>
        /// The instance of product group SDAO.
        /// </summary>
        private IProductGroupSDAO _productGroupSDAO;

        /// <summary>
        /// Initializes a new instance of the <see cref="CategoryDAO" /> class.
        /// </summary>
        /// <param name="daoServiceAggregate">The aggregated DAO services.</param>
        /// <param name="stockSDAO">The stock sdao.</param>
        /// <param name="productGroupSDAO">The product group sdao</param>
        public CategoryDAO(IDAOServiceAggregate daoServiceAggregate, IStockSDAO stockSDAO, IProductGroupSDAO productGroupSDAO)
            : base(daoServiceAggregate)
        {
            // Both SDAOs are checked before being stored so a missing dependency fails at
            // construction.
            Ensure.IsNotNull("stockSDAO", stockSDAO);
            this._stockSDAO = stockSDAO;
            Ensure.IsNotNull("productGroupSDAO", productGroupSDAO);
            this._productGroupSDAO = productGroupSDAO;
        }

        /// <summary>
        /// Finds the product group.
        /// </summary>
        /// <param name="code">The code which has to be searched for.</param>
        /// <returns>An instance of product group.</returns>
        private ProductGroup FindProductGroup(string code)
        {
            return this._productGroupSDAO.GetProductGroup(code);
        }

        /// <summary>
        /// Populates the category data.
        /// </summary>
        /// <param name="searchCat">The instance of the search category used for reading.</param>
        /// <param name="categoryDto">The DTO instance which has to be populated.</param>
        private void PopulateCategoryData(ProdGroupSearchCat searchCat, CategoryDTO categoryDto)
        {
            foreach (SearchValue value in searchCat.SearchCategory.SearchValues)
            {
                // Each value keeps a back reference to its owning category, so the object graph is
                // cyclic.
                categoryDto.CategoryValues.Add(
                    new CategoryValueDTO
                    {
                        Value = value.Name,
                        Parent = categoryDto
                    });
            }
        }

        /// <summary>
        /// Returns a collection of category values
        /// </summary>
        /// <param name="categoryName">The category name.</param>
        /// <returns>Returns a collection of category values</returns>
        public List<CategoryValueDTO> CategoryValues(string categoryName)
        {
            ProdGroupSearchValueViews prodGroupSearchValueFromViews = new ProdGroupSearchValueViews();
            // Values are filtered by the category name given; an unknown name simply yields no
            // rows.
            prodGroupSearchValueFromViews.Query.Filters.Add(new Sage.ObjectStore.Filter("SearchCategory", categoryName));
            prodGroupSearchValueFromViews.Find();
            // Nothing matched, so an empty list is returned rather than null.
            if (prodGroupSearchValueFromViews.IsEmpty)
            {
                return new List<CategoryValueDTO>();
            }

            // Every matching value of the category is returned.
            List<CategoryValueDTO> categoryValues = new List<CategoryValueDTO>();
            foreach (ProdGroupSearchValueView searchValueView in prodGroupSearchValueFromViews)
            {
                categoryValues.Add(new CategoryValueDTO { Value = searchValueView.Name });
            }

            return categoryValues;
        }

        /// <summary>
        /// Gets the categories list by product group code.
        /// </summary>
        /// <param name="productGroupCode">The product group code.</param>
        /// <param name="cacheManager">Cache manager.</param>
        /// <returns>Returns the category dto list.</returns>
        public List<CategoryDTO> GetCategoriesByProductGroup(string productGroupCode, ICacheManager cacheManager)
        {
            bool itemFromCache = false;
            // Results are cached per service instance under "ProductCodeCategories" keyed by group
            // code; on a miss the uncached overload below fills the entry.
            return (List<CategoryDTO>)cacheManager.GetCacheItem(CacheLevel.CompanyLevel, "ProductCodeCategories", productGroupCode, this.GetCategoriesByProductGroup, ref itemFromCache);
        }

        /// <summary>
        /// Returns a list of category values for the product group in which the Stock Code is identified
        /// </summary>
        /// <param name="productGroupCode">Code of product group to which category is related</param>
        /// <returns>Category Values</returns>
        public List<CategoryDTO> GetCategoriesByProductGroup(string productGroupCode)
        {
            ProductGroup productGroup = this.FindProductGroup(productGroupCode);
            // An unknown group returns null, not an empty list; callers must tell these apart,
            // since a group with no categories gives an empty list.
            if (productGroup == null)
            {
                return null;
            }

            return this.GetCategoriesFromProductGroup(productGroup);
        }

        /// <summary>
        /// Returns a list of category values for the product group in which the Stock Code is identified
        /// </summary>
        /// <param name="productGroup">Product group instance to which category is related</param>
        /// <returns>Category Values</returns>
        private List<CategoryDTO> GetCategoriesFromProductGroup(ProductGroup productGroup)
        {
            List<CategoryDTO> collCategoryDCategoryDataTransferObject = new List<CategoryDTO>();
            // One CategoryDTO is made for each search category on the group, in the order the
            // group's collection returns them.
            foreach (ProdGroupSearchCat searchCat in productGroup.SearchCategories)
            {
                CategoryDTO categoryData = new CategoryDTO
                {
                    CategoryValues = new List<CategoryValueDTO>(),
                    Name = searchCat.SearchCategory.Name
                };
                this.PopulateCategoryData(searchCat, categoryData);
                collCategoryDCategoryDataTransferObject.Add(categoryData);
            }

            return collCategoryDCategoryDataTransferObject;
        }

        /// <summary>
        /// Returns a list of category values for the product group in which the Stock Code is identified
        /// </summary>
        /// <param name="code">Code of Stock item to which category values are related</param>
        /// <param name="cacheManager">Cache manager</param>
        /// <returns>Category Data Transfer Object</returns>
        public List<CategoryDTO> GetCategoriesByStockCode(string code, ICacheManager cacheManager)
        {
            bool itemFromCache = false;
            // Results are cached per service instance under "GetCategoriesByStockCode", keyed by
            // stock code, separately from the product-group cache.
            return (List<CategoryDTO>)cacheManager.GetCacheItem(CacheLevel.CompanyLevel, "GetCategoriesByStockCode", code, this.GetCategoriesByStockCode, ref itemFromCache);
        }

        /// <summary>
        /// Returns a list of category values for the product group in which the Stock Code is identified
        /// </summary>
        /// <param name="code">Code of Stock item to which category values are related</param>
        /// <returns>Category Data Transfer Object</returns>
        public List<CategoryDTO> GetCategoriesByStockCode(string code)
        {
            StockItem stockItem = this._stockSDAO.GetStockItem(code);
            // An unknown stock code returns null rather than an empty list.
            if (stockItem == null)
            {
                return null;
            }

            // The categories come from the stock item's product group, so every item in the same
            // group gets the same list.
            return this.GetCategoriesFromProductGroup(stockItem.ProductGroup);
        }
    }
}
