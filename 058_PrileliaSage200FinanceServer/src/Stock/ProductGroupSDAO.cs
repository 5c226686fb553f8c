namespace Prilelia.Sage200.Finance.Server.Stock
{
    using System.Collections.Generic;
    using System.Linq;
    using DTO.Base;
    using Sage.Accounting.Stock;
    using Prilelia.Sage200.Server.Core;
    using Prilelia.Sage200.Types.DAO;
    using DTO.Base.Interfaces;
    using Types;
    /// <summary>
    /// Product group sdao class responsible for returning the product group code information from the data store.
    /// </summary>
    public class ProductGroupSDAO : SageDAOBase, IProductGroupSDAO
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ProductGroupSDAO" /> class.
        /// </summary>
        /// <param name="daoServiceAggregate">The aggregated DAO services.</param>
        public ProductGroupSDAO(IDAOServiceAggregate daoServiceAggregate)
            : base(daoServiceAggregate)
        {
        }

        /// <summary>
        /// Returns a list of product codes which are available in the data store.
        /// </summary>
        /// <returns>A list containing product codes</returns>
        public List<CodeAndNameDTO> GetProductCodes()
        {
            // This reads every product group with no filter or paging setting; each code is paired
            // with its description.
            return
                new ProductGroups().Cast<ProductGroup>().Select(
                    p => new CodeAndNameDTO(p.Code, p.Description)).ToList();
        }

        /// <summary>
        /// Returns the product group of the specified product group code.
        /// </summary>
        /// <param name="productGroupCode">The product group code.</param>
        /// <returns>Instance of the product group.</returns>
        public ProductGroup GetProductGroup(string productGroupCode)
        {
            ProductGroups productGroups = new ProductGroups();
            // The group is filtered by code; when several match, only the first is returned.
            productGroups.Query.Filters.Add(new Sage.ObjectStore.Filter("Code", productGroupCode));
            productGroups.Find();
            // An unknown code returns null.
            if (productGroups.IsEmpty)
            {
                return null;
            }

            return productGroups.First;
        }

        /// <summary>
        /// Returns the product group of the specified product group code.
        /// </summary>
        /// <param name="productGroupCode">The product group code.</param>
        /// <param name="cacheManager">Cache manager.</param>
        /// <returns>Instance of the product group.</returns>
        public ProductGroup GetProductGroup(string productGroupCode, ICacheManager cacheManager)
        {
            bool itemFromCache = false;
            // Groups are cached per service instance under "ProductGroup", so later calls with the
            // same code reuse the object found first.
            return (ProductGroup)cacheManager.GetCacheItem(CacheLevel.CompanyLevel, "ProductGroup", productGroupCode, this.GetProductGroup, ref itemFromCache);
        }
    }
}
