/*
 * Reconciles the use-by-date and shelf-life settings between the request and the Sage stock item
 * of a traceable item. Missing request values are filled from the stored item, and supplied values
 * are written to it. IsDirty is set only when a stored value actually changes. Shelf-life fields
 * are refused when use-by dates are off. The time unit is resolved last, in PopulateShelfLifeType,
 * through _stockServerDAO.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.Stock.Server.Validation.BatchAndSerialNumber
{
    public class ShelfLifeValidator : StockBaseValidator
    {
        public ShelfLifeValidator(
            IValidatorServiceAggregate validatorServiceAggregate,
            StockServerDAO stockServerDAO,
            IStockSystemValuesProvider stockSystemValuesProvider)
            : base(validatorServiceAggregate, stockServerDAO, stockSystemValuesProvider)
        {

        }
        protected override bool InternalValidate(StockDto objectToValidate)
        {
            var stockItem = (StockItem)objectToValidate.SageObject;
            // Non-traceable items pass untouched.
            if (!stockItem.IsItemTraceable)
                return true;

            var pg = stockItem.ProductGroup;


            // A supplied flag overrides the stored one. A missing flag is back-filled, so the
            // checks below always see the effective setting.
            if (objectToValidate.UsesUseByDates != null)
            {
                if(objectToValidate.UsesUseByDates.Value != stockItem.UsesUseByDate)
                {
                    stockItem.UsesUseByDate = objectToValidate.UsesUseByDates.Value;
                    objectToValidate.IsDirty = true;
                }
            }
            else
                objectToValidate.UsesUseByDates = stockItem.UsesUseByDate;

            // Example: the item stores use-by dates as off, the request omits the flag and sends
            // ShelfLife 30. The flag is back-filled as false, so the request is rejected.
            if(objectToValidate.UsesUseByDates == false)
            {
                if (objectToValidate.ShelfLife != null || objectToValidate.ShelfLifeType != null)
                {
                    AddMessage("CannotUseShelfLifeFieldsUnlessUsesUseByDate");
                    return false;
                }
                else
                    return true;
            }

            // By this point stockItem.UsesUseByDate already holds any value supplied above, so a
            // missing shelf life is taken from the stored value.
            if (objectToValidate.ShelfLife == null)
                objectToValidate.ShelfLife = stockItem.UsesUseByDate ? stockItem.ShelfLife : 0;

            // Zero is accepted, and only negative lengths fail.
            if(objectToValidate.ShelfLife < 0)
            {
                AddMessage("ShelfLifeValidator.InvalidShelfLifeValue", objectToValidate.ShelfLifeType);
                return false;
            }

            if (stockItem.ShelfLife != objectToValidate.ShelfLife)
            {
                stockItem.ShelfLife = objectToValidate.ShelfLife.Value;
                objectToValidate.IsDirty = true;
            }

            // The unit is resolved only after the length has passed, so a bad length is reported
            // before a bad unit name.
            if (!PopulateShelfLifeType(stockItem, objectToValidate))
                return false;

            return true;
        }
        /// <summary>
        /// Converts the unit name to TimeUnitEnum through the lookup. A blank unit keeps the
        /// stored unit, so leaving it out on an update does not change it.
        /// </summary>
        private bool PopulateShelfLifeType(StockItem stockItem, StockDto objectToValidate)
        {
            TimeUnitEnum shelfLifeType;

            if(string.IsNullOrWhiteSpace(objectToValidate.ShelfLifeType))
            {
                shelfLifeType = stockItem.ShelfLifeType;
            }
            else
            {
                var intShelfLifeType = 0;
                // The lookup writes the numeric unit into intShelfLifeType. A false return means
                // the name was not recognised.
                if(!_stockServerDAO.ReadShelfLifeType(objectToValidate.ShelfLifeType, ref intShelfLifeType))
                {
                    AddMessage("ShelfLifeValidator.InvalidShelfLifeType", objectToValidate.ShelfLifeType);
                    return false;
                }
                // The looked-up number is cast directly to TimeUnitEnum.
                shelfLifeType = (TimeUnitEnum)intShelfLifeType;
            }



            // Comparing before assigning keeps IsDirty false when the unit is unchanged.
            if(shelfLifeType != stockItem.ShelfLifeType)
            {
                objectToValidate.IsDirty = true;
                stockItem.ShelfLifeType = shelfLifeType;
            }

            return true;
        }
    }
}
