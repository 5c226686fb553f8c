/*
 * Copies the plain stock fields of a StockDto onto the Sage stock item in its SageObject and
 * checks them. The validate method runs ten populate steps in a fixed order. Each step returns
 * false and adds a message on bad input, and later steps still run after a failure, so one pass
 * reports every invalid field. Tax codes and units come from the injected DAOs through the cache
 * manager. Some Sage warnings are registered as allowable for the item through
 * Application.AllowableWarnings, in some cases only when the DTO asks to ignore them. At the end
 * the DTO's IsDirty is copied from the stock item.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Linq.Expressions;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Stock;
using Sage.ObjectStore;
using StringExtensions = Prilelia.DTO.Base.StringExtensions;
using Unit = Sage.Accounting.Stock.Unit;

namespace Prilelia.Sage200.Stock.Server.Validation
{
    public class StockItemValidator : StockBaseValidator
    {
        /// <summary>
        /// Supplies the tax code lookup used by PopulateTradingSettings.
        /// </summary>
        private readonly ITaxCodesAndTypesSDAO _taxSdao;
        /// <summary>
        /// Supplies the stock unit lookup used by SetStockUnits.
        /// </summary>
        private readonly IStockSDAO _stockSDAO;

        public StockItemValidator(IValidatorServiceAggregate validatorServiceAggregate, StockServerDAO stockServerDAO, IStockSystemValuesProvider stockSystemValuesProvider, ITaxCodesAndTypesSDAO taxSdao, IStockSDAO stockSDAO)
            : base(validatorServiceAggregate, stockServerDAO, stockSystemValuesProvider)
        {
            if (taxSdao == null)
            {
                throw new ArgumentNullException("taxSdao");
            }
            if (stockSDAO == null)
            {
                throw new ArgumentNullException("stockSDAO");
            }

            _taxSdao = taxSdao;
            _stockSDAO = stockSDAO;
        }

        protected override bool InternalValidate(StockDto objectToValidate)
        {
            bool result = true;

            // Default parameters for messages added by the populate steps. Several steps replace
            // this list before adding their own message, and it is not restored afterwards.
            MessageParameters = new List<string>
            {
                objectToValidate.StockUnit, 
                objectToValidate.TaxCode, 
                objectToValidate.LabelPrintingOptions, 
                objectToValidate.Code,
                objectToValidate.BOMOption,
            };

            var stockItem = (StockItem)objectToValidate.SageObject;

            try
            {
                // Every step writes into the same stock item, and a false from any step only
                // clears result. Only an exception stops the remaining steps.
                if (!PopulateTradingSettings(stockItem, objectToValidate))
                    result = false;
                if (!PopulateManufacturerDetails(stockItem, objectToValidate))
                    result = false;
                if (!PopulateSalesOrders(stockItem, objectToValidate))
                    result = false;
                if (!PopulateCostingMethod(stockItem, objectToValidate))
                    result = false;
                if (!PopulateItemDescription(stockItem, objectToValidate))
                    result = false;
                if (!PopulateLabelPrintingOptions(stockItem, objectToValidate))
                    result = false;
                if (!PopulateItemStatus(stockItem, objectToValidate))
                    result = false;
                if (!PopulateLandedCost(stockItem, objectToValidate))
                    result = false;
                if (!PopulateExtraDetailFor2016(stockItem, objectToValidate))
                    result = false;
                if (!PopulateBOMOptions(stockItem, objectToValidate))
                    result = false;

                // Without multiple locations, the Ex20237 warning is registered as allowable for
                // this item.
                if (!stockItem.StockLedger.Setting.UseMultipleLocations)
                    Application.AllowableWarnings.Add(stockItem, typeof(Ex20237Exception));
                // Overwrites the DTO's flag with the item's flag, so an earlier true on the DTO is
                // replaced when the item reports no change.
                objectToValidate.IsDirty = stockItem.IsDirty;

                return result;
            }
            catch (SageAccountingException e)
            {
                // A Sage accounting exception from any step ends validation here, with the
                // exception text as the message; steps after the throwing one do not run.
                AddMessage(e.Message);
                return false;
            }
        }

        /// <summary>
        /// Null means not supplied. Null and empty compare as equal, so an empty string only
        /// replaces an item barcode that has text.
        /// </summary>
        private bool PopulateExtraDetailFor2016(StockItem stockItem, StockDto objectToValidate)
        {
            if (objectToValidate.Barcode != null && ((objectToValidate.Barcode ?? "") != (stockItem.Barcode ?? "")))
            {
                stockItem.Barcode = objectToValidate.Barcode;
            }
            return true;
        }

        /// <summary>
        /// Resolves the BOM option text to a BOMItemTypeEnum and applies it. Changing type can
        /// raise a warning or be refused for existing items that hold stock or are used by a BOM.
        /// Ex20934 is registered as allowable whenever the type ends up non-normal.
        /// </summary>
        private bool PopulateBOMOptions(StockItem stockItem, StockDto copyFrom)
        {
            var result = true;

            // When neither BOM nor manufacturing is enabled, the option is ignored and the step
            // passes.
            if (_stockSystemValuesProvider.IsBOMOrManufacturingEnabled())
            {
                var newBOMOption = copyFrom.BOMOption;
                if (!string.IsNullOrWhiteSpace(newBOMOption))
                {
                    // Text found among the replacement map's values is swapped for that entry's
                    // key; any other text is used as given. Where several entries share the value,
                    // the first one enumerated wins.
                    newBOMOption = StockServerDAO.BOMOptionsReplacement().ContainsValue(copyFrom.BOMOption)
                        ? StockServerDAO.BOMOptionsReplacement()
                      .FirstOrDefault(x => (x.Value ?? "") == (copyFrom.BOMOption ?? "")).Key
                        : copyFrom.BOMOption;

                    BOMItemTypeEnum boMItemTypeEnum;
                    // The enum name is built from a fixed prefix plus the option, and this
                    // overload matches case-sensitively, so text differing from the member suffix
                    // only in case fails with InvalidBOMOption.
                    if (!Enum.TryParse("EnumBOMItemType" + newBOMOption, out boMItemTypeEnum))
                    {
                        AddMessage("InvalidBOMOption", copyFrom.BOMOption);
                        result = false;
                    }
                    else if (stockItem.BOMItemType != boMItemTypeEnum)
                    {
                        // Turning a complete, active item that no BOM uses into a non-normal type
                        // raises NoBOMForPhantom. If the DTO ignores that warning, Ex20934 is
                        // registered as allowable and processing continues; otherwise the type is
                        // set and the step fails.
                        if (stockItem.IsCompleteItem && boMItemTypeEnum != BOMItemTypeEnum.EnumBOMItemTypeNormal &&
                            !stockItem.IsInUseByBOM && stockItem.StockItemStatus == StockItemStatusEnum.Active)
                        {
                            if (IgnoreWarning(copyFrom, "NoBOMForPhantom"))
                            {
                                Application.AllowableWarnings.Add(stockItem,
                                                                 typeof (Ex20934Exception));
                            }
                            else
                            {
                                // return now to prevent save attempt.
                                stockItem.BOMItemType = boMItemTypeEnum;
                                return false;
                            }
                        }

                        // Only existing items are checked here. A built phantom may not hold
                        // stock, and an item used by a BOM cannot become normal. Each refusal
                        // replaces the message parameters with a full sentence sent under the
                        // Generic key.
                        if (!stockItem.IsNew)
                        {
                            switch (boMItemTypeEnum)
                            {
                                case BOMItemTypeEnum.EnumBOMItemTypeBuiltPhantom:
                                    if (stockItem.Holding.QuantityInStock != 0)
                                    {
                                        MessageParameters = new List<string>
                                        {
                                            "The '" + copyFrom.Code +
                                            "' cannot be marked as a built Phantom as there is currently stock held for the item."
                                        };
                                        AddMessage("Generic");
                                        return false;
                                    }
                                    break;
                                case BOMItemTypeEnum.EnumBOMItemTypeNormal:
                                    if (stockItem.IsInUseByBOM)
                                    {
                                        MessageParameters = new List<string>
                                        {
                                            "A BOM exists for the '" + copyFrom.Code +
                                            "'. The BOM must be removed before the item can be marked as a component."
                                        };
                                        AddMessage("Generic");
                                        return false;
                                    }
                                    break;
                            }
                        }
                        stockItem.BOMItemType = boMItemTypeEnum;
                    }
                }

                // Any non-normal type left after a successful pass gets Ex20934 registered as
                // allowable, whether or not the type changed in this call.
                if (result && stockItem.BOMItemType != BOMItemTypeEnum.EnumBOMItemTypeNormal)
                {
                    Application.AllowableWarnings.Add(stockItem,
                                                     typeof(Ex20934Exception));
                }
            }

            return result;
        }

        /// <summary>
        /// Sets the stock unit and tax code. A stock unit failure does not stop the tax code from
        /// being checked.
        /// </summary>
        private bool PopulateTradingSettings(StockItem stockItem, StockDto copyFrom)
        {
            var result = true;

            if (!string.IsNullOrWhiteSpace(copyFrom.StockUnit))
            {
                // SetStockUnits returns false only after adding InvalidUOM, so a bad unit produces
                // two messages.
                if (!SetStockUnits(ref stockItem, copyFrom))
                {
                    AddMessage("StockValidator.InvalidStockUnitException");
                    result = false;
                }
            }

            // Either a tax name or a short tax code triggers the lookup; the DAO receives the
            // whole DTO to resolve it.
            if (!string.IsNullOrWhiteSpace(copyFrom.TaxCode) || copyFrom.TaxCodeShort.HasValue)
            {
                try
                {
                    var tc = _taxSdao.GetTaxCode(copyFrom, CacheManager);
                    if (tc == null)
                    {
                        AddMessage("StockValidator.InvalidTaxCodeException");
                        result = false;
                    }
                    else
                    {
                        // We only want to update the tax code if a change has occurred. Although no harm will ever be done
                        // by always setting it, setting it generates and update in the SDIgnitor, which causes perf issues
                        if (stockItem.TaxCode.Code != tc.Code)
                        {
                            stockItem.TaxCode = tc;

                            // Update the stockDTO as well to avoid conflicts in the datamaper
                            copyFrom.TaxCode = tc.Name;
                            copyFrom.TaxCodeShort = tc.Code;
                        }
                        // A failed stock unit check earlier in this method keeps result false.
                    }
                }
                catch (TaxCodeMismatchException)
                {
                    // The lookup threw TaxCodeMismatchException, so the message parameters are
                    // replaced with the short code followed by the name.
                    MessageParameters = new List<string>
                    {
                        copyFrom.TaxCodeShort.ToString(),
                        copyFrom.TaxCode,
                    };
                    AddMessage("MissMatchDetailTaxNameAndCode");
                    result = false;
                }
            }

            return result;
        }

        /// <summary>
        /// Null means not supplied; an empty string is copied and clears the field. This step never
        /// fails.
        /// </summary>
        private bool PopulateManufacturerDetails(StockItem stockItem, StockDto copyFrom)
        {
            if (copyFrom.Manufacturer != null)
            {
                stockItem.Manufacturer = copyFrom.Manufacturer;
            }
            if (copyFrom.PartNumber != null)
            {
                stockItem.PartNumber = copyFrom.PartNumber;
            }

            return true;
        }

        /// <summary>
        /// Only "N" (trimmed, in any case) means inactive; every other non-null text, including an
        /// empty string, means active.
        /// </summary>
        private bool PopulateItemStatus(StockItem stockItem, StockDto copyFrom)
        {
            if (copyFrom.Status != null)
            {
                var stockItemStatus = copyFrom.Status.Trim().ToUpper() == "N"
                                          ? StockItemStatusEnum.Inactive
                                          : StockItemStatusEnum.Active;
                if (stockItem.StockItemStatus != stockItemStatus)
                {
                    try
                    {
                        // Setting the status can throw NonZeroStockLevelException. When the DTO
                        // ignores the Generic warning with that text, the exception type is
                        // registered as allowable and the status is set again. Otherwise the step
                        // fails with the text as its parameter.
                        stockItem.StockItemStatus = stockItemStatus;
                    }
                    catch (NonZeroStockLevelException ex)
                    {
                        MessageParameters = new List<string> {ex.Message};
                        if (
                            !IgnoreWarning(copyFrom, "Generic",
                                           new[]
                                           {
                                               ex.Message
                                           }))
                            return false;

                        Application.AllowableWarnings.Add(stockItem, ex.GetType());
                        stockItem.StockItemStatus = stockItemStatus;
                    }

                    // The inactive date is written only when the status actually changes to
                    // inactive in this call.
                    if (copyFrom.InactivationDate.HasValue && stockItemStatus == StockItemStatusEnum.Inactive)
                    {
                        stockItem.InactiveDate = copyFrom.InactivationDate.Value;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Accepts three forms: exactly "NA" means not applicable, text ending in "%" is a
        /// percentage, and anything else is a value per item. For example, " 12.5% " is trimmed,
        /// stripped to 12.5, rounded to two places and stored as a percentage if it differs from
        /// the current rate.
        /// </summary>
        private bool PopulateLandedCost(StockItem stockItem, StockDto copyFrom)
        {
            // Product groups that do not use landed costs skip the field, even when the DTO
            // supplies one.
            if (!stockItem.ProductGroup.UseLandedCosts)
            {
                return true;
            }

            if (string.IsNullOrWhiteSpace(copyFrom.LandedCost))
                return true;

            // This comparison is exact: the text is not trimmed and case matters, so " NA" or "na"
            // falls through to number parsing and fails.
            if (copyFrom.LandedCost == "NA")
            {
                stockItem.LandedCostsType = LandedCostsTypeEnum.NotApplicable;
            }
            else if (copyFrom.LandedCost.Trim().EndsWith("%"))
            {
                // Text that is not a number is reported as a message.
                double parsedRate;
                // double.TryParse uses the current culture's number format.
                if (!double.TryParse(copyFrom.LandedCost.Trim().Replace("%", string.Empty), out parsedRate))
                {
                    MessageParameters = new List<string> { "The landed cost '" + copyFrom.LandedCost + "' is not a valid number." };
                    AddMessage("Generic");
                    return false;
                }
                var landedCostRate = Sage.Common.Helper.NumberHelper.Round(parsedRate, 2);
                // The limit applies after rounding: 999.99 passes and 1000 fails.
                if (landedCostRate > 999.99)
                {
                    AddMessage("StockItemValidator.LandedCostPercentageOverLimit");
                    return false;
                }
                // Type and rate are written together and only when the rate differs. An equal rate
                // leaves the current landed cost type unchanged.
                if ((double)stockItem.LandedCostsPercentage != landedCostRate)
                {
                    stockItem.LandedCostsType = LandedCostsTypeEnum.Percent;
                    stockItem.LandedCostsPercentage = (decimal)landedCostRate;
                }
            }
            else
            {
                double parsedValue;
                if (!double.TryParse(copyFrom.LandedCost.Trim(), out parsedValue))
                {
                    MessageParameters = new List<string> { "The landed cost '" + copyFrom.LandedCost + "' is not a valid number." };
                    AddMessage("Generic");
                    return false;
                }
                var landedCostValue = Sage.Common.Helper.NumberHelper.Round(parsedValue, 2);
                // The per-item value is capped after rounding, in the same way as the percentage.
                if (landedCostValue > 999999999999.99)
                {
                    AddMessage("StockItemValidator.LandedValueOverLimit");
                    return false;
                }
                // As with the rate, type and value are written only when the value differs from
                // the stored per-item cost.
                if (landedCostValue != (double)stockItem.LandedCostsPerItem)
                {
                    stockItem.LandedCostsType = LandedCostsTypeEnum.Value;
                    stockItem.LandedCostsPerItem = (decimal)landedCostValue;
                }
            }

            return true;
        }

        /// <summary>
        /// Null or empty input skips the step. Whitespace alone is not skipped: it trims to an
        /// empty string and fails the Y/N check.
        /// </summary>
        private bool PopulateSalesOrders(StockItem stockItem, StockDto copyFrom)
        {
            if (string.IsNullOrEmpty(copyFrom.AllowSalesOrders))
            {
                return true;
            }

            if (copyFrom.AllowSalesOrders.ToUpper().Trim() != "Y" && copyFrom.AllowSalesOrders.ToUpper().Trim() != "N")
            {
                AddMessage("StockValidator.InvalidSalesOrders");
                return false;
            }
            var sourceSO = stockItem.AllowSalesOrder ? "Y" : "N";
            if (sourceSO == null)
            {
                sourceSO = "";
            }
            if (sourceSO != (copyFrom.AllowSalesOrders.ToUpper().Trim() ?? ""))
            {
                // Set only when the current Y/N form differs from the upper-cased, trimmed input.
                stockItem.AllowSalesOrder = copyFrom.AllowSalesOrders.ToUpper().Trim() == "Y";
            }

            return true;
        }

        /// <summary>
        /// The text is prefixed with "Enum" and parsed ignoring case, so it must name a member
        /// without its prefix. Any other non-blank text fails with InvalidLabelPrintingOptions.
        /// </summary>
        private bool PopulateLabelPrintingOptions(StockItem stockItem,StockDto copyFrom)
        {
            if (string.IsNullOrWhiteSpace(copyFrom.LabelPrintingOptions)) return true;

            LabelPrintingOptionTypeEnum labelType;
            if (Enum.TryParse("Enum" + copyFrom.LabelPrintingOptions, true, out labelType))
            {
                if (labelType != stockItem.LabelPrintingOptionType)
                {
                    stockItem.LabelPrintingOptionType = labelType;
                }
                return true;
            }
            AddMessage("StockValidator.InvalidLabelPrintingOptions");
            return false;
        }

        /// <summary>
        /// Under standard costing, the DTO's average buying price becomes the standard cost when it
        /// differs. Under other methods, it sets the average buying price directly. It is refused
        /// only when an existing item already has a non-zero price that the DTO would change.
        /// </summary>
        private bool PopulateCostingMethod(StockItem stockItem,StockDto copyFrom)
        {
            // Setting Standard cost - only if Costing Method = Standard
            if (stockItem.CostingMethod == CostingMethodTypeEnum.EnumCostingMethodTypeStandard)
            {
                if (copyFrom.AverageBuyingPrice.HasValue)
                {
                    if (copyFrom.AverageBuyingPrice.Value != (double)stockItem.StandardCost)
                    {
                        stockItem.StandardCost = (decimal)copyFrom.AverageBuyingPrice.Value;
                    }
                }
            }
            else
            {
                if (copyFrom.AverageBuyingPrice.HasValue)
                {
                    // New items, and items whose price is still zero, accept any value; an equal
                    // value passes and is reassigned.
                    if (!stockItem.IsNew && stockItem.AverageBuyingPrice != decimal.Zero)
                    {
                        if (stockItem.AverageBuyingPrice != (decimal)copyFrom.AverageBuyingPrice.Value)
                        {
                            AddMessage("CannotAmendAverageBuyingPrice");
                            return false;
                        }
                    }

                    stockItem.AverageBuyingPrice = (decimal)copyFrom.AverageBuyingPrice.Value;
                }
            
            }

            return true;
        }

        /// <summary>
        /// Newline characters in the description are replaced through ReplaceNewLineCharacter.
        /// Exactly "Y" turns description-on-documents on, and any other non-null text turns it off.
        /// </summary>
        private bool PopulateItemDescription(StockItem stockItem, StockDto copyFrom)
        {
            if (copyFrom.Description != null)
            {
                stockItem.Description = StringExtensions.ReplaceNewLineCharacter(copyFrom.Description);
            }
            if (copyFrom.UseItemDescriptiononOrdersandInvoices != null)
            {
                stockItem.UseDescriptionOnDocs = copyFrom.UseItemDescriptiononOrdersandInvoices == "Y";
            }

            // The check uses the item's resulting values, so an item already using descriptions on
            // documents fails when its description ends up blank.
            if (stockItem.UseDescriptionOnDocs && string.IsNullOrWhiteSpace(stockItem.Description))
            {
                AddMessage("Item description is required to use description on documents.");
                return false;
            }

            return true;
        }

        /// <summary>
        /// Does nothing when the unit names already match, with null treated as empty. Otherwise it
        /// looks up the unit, and a miss adds InvalidUOM and fails. The unit goes on the first
        /// Stock-type row that accepts it; rows whose assignment throws a Sage accounting exception
        /// are skipped. The item is marked dirty even when no row accepted the unit.
        /// </summary>
        private bool SetStockUnits(ref StockItem stockitem,StockDto stkDTO)
        {
            if ((stockitem.StockUnitOfMeasure.Unit.Name ?? "") != (stkDTO.StockUnit ?? ""))
            {
                var unit = _stockSDAO.GetSageStockUnit(stkDTO.StockUnit, CacheManager);
                if (unit == null)
                {
                    AddMessage("StockItemValidator.InvalidUOM");
                    return false;
                }

                // we need to be able to set units on either normal stock or bought components. 
                foreach (StockItemUnitUOMType uomType in stockitem.UnitUoMTypes)
                {
                    try
                    {
                        if (uomType.UnitOfMeasureType != UnitTypeEnum.Stock)
                        {
                            continue;
                        }
                        // The handler is attached only for this assignment, so validation failures
                        // on the row are suppressed rather than cancelling it. The finally block
                        // detaches it on every path, including continue and break.
                        uomType.StockItemUnit.Validated += OnValidated;
                        uomType.StockItemUnit.Unit = unit;
                        stkDTO.UOMSageObject = unit;
                        stockitem.StockUnitName = unit.Name;
                        // New DTOs also take the unit precision from the unit's multiple of the
                        // base unit and set the stock unit of measure directly.
                        if (stkDTO.IsNew)
                        {
                            stockitem.StockUnitOfMeasure.StockItemUnit.UnitPrecision = unit.MultipleOfBaseUnit;
                            stockitem.StockUnitOfMeasure.Unit = unit;
                        }
                        break;
                    }
                    catch (SageAccountingException)
                    {
                        continue;
                    }
                    finally
                    {
                        uomType.StockItemUnit.Validated -= OnValidated;
                    }
                }
                stockitem.IsDirty = true;
            }
            return true;
        }

        /// <summary>
        /// Suppresses the validation exception and leaves the change uncancelled; it is attached
        /// only inside SetStockUnits.
        /// </summary>
        private void OnValidated(object sender, ValidatedEventArgs e)
        {
            e.SuppressException = true;
            e.Cancel = false;
        }
        /// <summary>
        /// Finds the stock unit.
        /// </summary>
        /// <param name="unit">The unit.</param>
        /// <param name="stockCode">The stock code.</param>
        /// <returns></returns>
        protected internal Sage.Accounting.Stock.StockItemUnit FindStockUnit(string unit, string stockCode)
        {
            // An unknown stock code throws. A known item without a unit of that name returns null;
            // otherwise the first matching view's unit is returned.
            StockItem stockItem = FindStockItem(stockCode);
            if (stockItem == null)
            {
                throw new Exception(string.Format("Invalid stock code: '{0}'", stockCode));
            }

            Sage.Accounting.Stock.Views.StockItemUnitViews stockunitViews = new Sage.Accounting.Stock.Views.StockItemUnitViews();
            // Both filters apply together: the item's ID and the exact unit name.
            stockunitViews.Query.Filters.Add(new Sage.ObjectStore.Filter("ItemID", Sage.Common.Data.FilterOperator.Equals, stockItem.Item));
            stockunitViews.Query.Filters.Add(new Sage.ObjectStore.Filter("Name", Sage.Common.Data.FilterOperator.Equals, unit));
            if (stockunitViews.IsEmpty)
            {
                return null;
            }

            return stockunitViews.First.StockItemUnit;
        }

        /// <summary>
        /// Finds the stock item.
        /// </summary>
        /// <param name="code">The code.</param>
        /// <returns></returns>
        protected internal Sage.Accounting.Stock.StockItem FindStockItem(string code)
        {
            // Filters on code alone and returns the view's First; FindStockUnit treats a null
            // result as an unknown code.
            StockItems stockitems = new StockItems();
            stockitems.Query.Filters.Add(new Sage.ObjectStore.Filter("Code", code));
            return stockitems.First;
        }
    }
}
