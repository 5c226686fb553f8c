/*
 * Copies the optional fields of a supplier price list row onto the StockItemSupplier object
 * already placed in the DTO's SageObject. It assigns only values that are present, so absent
 * fields keep their stored values. An unknown lead time unit marks the row invalid, but the
 * remaining fields are still applied. An unrecognised price source, or a SageAccountingException
 * raised by a setter, ends validation at once with false. On every path that reaches the end, the
 * DTO is flagged dirty.
 */
using System;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Stock;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.SupplierPriceList.Server.Validation
{
    public class StockItemValidator : DTOValidatorBase<StockItemSupplierDTO>
    {
        private readonly ISupplierPriceListSDAO _supplierPriceListSDAO;

        public StockItemValidator(ISupplierPriceListSDAO supplierPriceListSDAO)
        {
            if (supplierPriceListSDAO == null) throw new ArgumentNullException("supplierPriceListSDAO");
            _supplierPriceListSDAO = supplierPriceListSDAO;
        }


        protected override bool InternalValidate(StockItemSupplierDTO objectToValidate)
        {
            try
            {
                var isValid = true;
                var stockItem = (StockItemSupplier)objectToValidate.SageObject;

                if (!string.IsNullOrWhiteSpace(objectToValidate.SupplierStockCode))
                {
                    // The comparison uses the trimmed input, so input that differs only by
                    // surrounding spaces leaves the stored code unchanged.
                    if (!stockItem.SupplierStockCode.Equals(objectToValidate.SupplierStockCode.Trim()))
                    {
                        stockItem.SupplierStockCode = objectToValidate.SupplierStockCode;
                    }
                }

                if (objectToValidate.LeadTime.HasValue)
                {
                    // Math.Round uses banker's rounding by default, so 2.5 becomes 2 and 3.5
                    // becomes 4 before the narrowing cast to short.
                    stockItem.LeadTime = (short)Math.Round(objectToValidate.LeadTime.Value);
                }

                if (!string.IsNullOrWhiteSpace(objectToValidate.LeadTimeUnit))
                {
                    var leadTimeUnit = this._supplierPriceListSDAO.FindLeadTimeUnit(objectToValidate.LeadTimeUnit);

                    if (leadTimeUnit == null)
                    {
                        this.AddMessage($"{nameof(StockItemValidator)}.InvalidLeadTimeUnit");
                        isValid = false;
                    }
                    else if (Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(leadTimeUnit) !=
                             (Int32)stockItem.LeadTimeUnit)
                    {
                        stockItem.LeadTimeUnit = (TimeUnitEnum)Microsoft.VisualBasic.CompilerServices.Conversions
                            .ToInteger(leadTimeUnit);
                    }
                }

                if (objectToValidate.UsualOrderQuantity.HasValue)
                {
                    stockItem.UsualOrderQuantity = objectToValidate.UsualOrderQuantity.Value;
                }

                if (objectToValidate.MinimumOrderQuantity.HasValue)
                {
                    stockItem.MinimumOrderQuantity = objectToValidate.MinimumOrderQuantity.Value;
                }

                if (objectToValidate.ListPrice.HasValue)
                {
                    stockItem.ListPrice = objectToValidate.ListPrice.Value;
                }

                if (objectToValidate.ListPriceExpiryDate.HasValue)
                {
                    stockItem.ListPriceExpiryDate = objectToValidate.ListPriceExpiryDate.Value;
                }

                if (objectToValidate.PriceSource == null)
                {
                    // A missing price source defaults to last buying price, and the default is
                    // written back onto the DTO itself.
                    objectToValidate.PriceSource = "Last Buying Price";
                }

                try
                {
                    // A conversion failure returns straight away, so the landed cost fields below
                    // are not applied and IsDirty is not set.
                    stockItem.PricingSource = ToPricingSourceEnum(objectToValidate.PriceSource);
                }
                catch (Exception)
                {
                    this.AddMessage("InvalidPriceSource", objectToValidate.PriceSource);
                    return false;
                }

                // Matching ignores trailing spaces but is case sensitive, and any other text
                // leaves LandedCostsType as it is.
                if (objectToValidate.LandedCost != null &&
                    objectToValidate.LandedCost.TrimEnd() == "PercentageBased")
                {
                    stockItem.LandedCostsType = LandedCostsTypeEnum.PercentageBased;
                }
                else if (objectToValidate.LandedCost != null &&
                         objectToValidate.LandedCost.TrimEnd() == "ValueBased")
                {
                    stockItem.LandedCostsType = LandedCostsTypeEnum.ValueBased;
                }

                if (objectToValidate.LandedCostsPercentage.HasValue)
                {
                    stockItem.LandedCostsPercentage = objectToValidate.LandedCostsPercentage.Value;
                }

                if (objectToValidate.LandedCostsValue.HasValue)
                {
                    stockItem.LandedCostsValue = objectToValidate.LandedCostsValue.Value;
                }

                // This is set even when isValid is false because of the lead time unit.
                objectToValidate.IsDirty = true;


                return isValid;
            }
            catch (SageAccountingException ex)
            {
                this.AddMessage(ex.Message);
                return false;
            }
        }


        /// <summary>
        /// Case and spaces are ignored, so "list price" becomes "LISTPRICE" and maps to ListPrice.
        /// Anything else throws, which the caller reports as InvalidPriceSource.
        /// </summary>
        protected static PricingSourceEnum ToPricingSourceEnum(string str)
        {
            switch (str.ToUpper().Replace(" ", ""))
            {
                case "LASTBUYINGPRICE":
                    return PricingSourceEnum.LastBuyingPrice;
                case "LISTPRICE":
                    return PricingSourceEnum.ListPrice;
                default:
                    throw new Exception("Invalid price source");
            }
        }
    }
}
