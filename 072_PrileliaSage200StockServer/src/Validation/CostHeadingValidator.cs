/*
 * Validates and applies the manufacturing cost heading for a stock item. For a new item with no
 * cost heading given, it copies the heading of the item's product group from the manufacturing
 * product group records, failing with CostingHeadRequired when no group matches. Otherwise a
 * non-blank name is looked up among stock-type cost headings, failing with InvalidCostHeading when
 * absent. A found heading is assigned to the manufacturing stock item only when its name differs.
 * An existing item with a blank heading is left unchanged.
 */
using System.Linq;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Stock;
using Sage.Common.Data;
using Sage.Manufacturing.BusinessObjects;
using Sage.Manufacturing.BusinessObjects.Stock;
using Sage.Manufacturing.BusinessObjects.Stock.Factories;
using Sage.Manufacturing.BusinessObjects.SystemManager;
using Sage.Manufacturing.BusinessObjects.SystemManager.Factories;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Stock.Server.Validation
{
    public class CostHeadingValidator : DTOValidatorBase<StockDto>
    {
        protected override bool InternalValidate(StockDto objectToValidate)
        {
            var manufacturing = objectToValidate.ManufacturingDTO;
            // The requested cost heading name is supplied as the parameter for any message added
            // below.
            MessageParameters = new[] { manufacturing.CostHeading }.ToList();
            var stock = (StockItem)objectToValidate.SageObject;
            var mseStock = (MseStockItem)manufacturing.SageObject;

            //This code will be active when new record is saved by default CostHeading will assigned if it's available.
            if (stock.IsNew && string.IsNullOrWhiteSpace(manufacturing.CostHeading))
            {
                var productGroupCollection = MseProductGroupCollectionFactory.Factory.CreateNew();
                productGroupCollection.Query.Filters.Add(new Filter("ProductGroupID", FilterOperator.Equals, stock.ProductGroup));
                productGroupCollection.Find();

                if (productGroupCollection.First != null)
                {
                    mseStock.CostHeading = productGroupCollection.First.CostHeading;

                    return true;
                }

                AddMessage("CostingHeadRequired");

                return false;
            }

            //If cost heading is empty leave it without validate, where it's required the user has that issue.
            if (!string.IsNullOrWhiteSpace(manufacturing.CostHeading))
            {
                var costHeading = GetCostHeading(manufacturing.CostHeading);

                if (costHeading == null)
                {
                    AddMessage("InvalidCostHeading");

                    return false;
                }

                // Names are compared with null treated as empty. Requesting Labour when Labour is
                // already set does nothing, while Labour against Materials swaps the heading and
                // flags the manufacturing DTO as dirty.
                if (mseStock.CostHeading == null || (mseStock.CostHeading.Name ?? "") != (costHeading.Name ?? ""))
                {
                    manufacturing.IsDirty = true;
                    mseStock.CostHeading = costHeading;
                }
            }

            return true;
        }

        /// <summary>
        /// It's able to find a CostHeading by it's name.
        /// </summary>
        /// <param name="name">Cost Heading name.</param>
        /// <returns>Tells if CostHeading exist and it's object.</returns>
        private CostHeading GetCostHeading(string name)
        {
            // Both filters apply together, so a heading with the right name but a different type
            // is not found. First is null when nothing matches, which the caller reports as
            // InvalidCostHeading.
            var costHeadingCollection = CostHeadingCollectionFactory.Factory.CreateNew();
            costHeadingCollection.Query.Filters.Add(new Filter("CostHeadingType", FilterOperator.Equals, CostHeadingType.Stock));
            costHeadingCollection.Query.Filters.Add(new Filter("Name", FilterOperator.Equals, name));
            costHeadingCollection.Find();

            return costHeadingCollection.First;
        }
    }
}
