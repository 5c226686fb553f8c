/*
 * Checks a sales order item DTO and copies its values onto the Sage SOP line object it wraps, so
 * that the Sage line ends up matching the request. InternalValidate picks a path from the Sage
 * line's own LineType: standard, additional charge or free text, while comment lines get no
 * line-type handling. The shared helpers set the tax code, prices, discount, cost and picking or
 * despatch comments. Most problems are reported through AddMessage with a false result instead of
 * a throw, and a SageAccountingException raised by a Sage setter is turned into a message. Tax
 * codes are cached by code across calls until Reset clears them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Exceptions.Financials;
using Sage.Accounting.Financials;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.PersistentObjects;
using Sage.Accounting.SOP;
using Sage.Accounting.Stock;
using Sage.Accounting.TaxModule;
using Sage.Common.Collections;
using Sage.Common.Mapping;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Details
{
    public class DetailValidator : DTOValidatorBase<SalesOrderItemDTO>
    {
        private readonly ISOPDAOBase _salesOrderSDAO;
        private readonly ITaxCodesAndTypesSDAO _taxCodesAndTypesSDAO;
        /// <summary>
        /// Keyed by the exact code string with the default case-sensitive comparer. Only codes that
        /// were found are stored, so an unknown code goes back to the DAO on every lookup.
        /// </summary>
        private readonly Dictionary<String, TaxCode> _taxCodesCache = new Dictionary<String, TaxCode>();

        public DetailValidator (ISOPDAOBase salesOrderSDAO, ITaxCodesAndTypesSDAO taxCodesAndTypesSDAO)
        {
            _salesOrderSDAO = salesOrderSDAO;
            _taxCodesAndTypesSDAO = taxCodesAndTypesSDAO;
        }
        /// <summary>
        /// Deleted items pass without touching the Sage object. A missing SageObject raises a plain
        /// Exception, which the SageAccountingException handler below does not catch, so it reaches
        /// the caller.
        /// </summary>
        protected override bool InternalValidate(SalesOrderItemDTO objectToValidate)
        {
            if (objectToValidate.IsDeleted) return true;

            bool success = true;

            if (objectToValidate.SageObject == null) throw new Exception("Sage Object not set");

            try
            {

                // Assigned before any population step, so it is already in place when the
                // AddMessage calls made further down run.
                MessageParameters = new[] {objectToValidate.TaxCode, objectToValidate.UnitDiscount, objectToValidate.Unit}.ToList();

                // The branch is chosen from the Sage line's type, not from the DTO's LineType.
                // PopulateUnitPriceAndDiscount later checks the DTO's LineType, so the two can
                // differ.
                LineTypeEnum sopLineType = ((SOPOrderReturnLine)objectToValidate.SageObject).LineType;

                switch (sopLineType)
                {
                    case LineTypeEnum.EnumLineTypeStandard:
                        {
                            var standardLine = (SOPStandardItemLine)objectToValidate.SageObject;

                            // Needs OrderDTO.SageObject to be an SOPOrderReturn, because the cast
                            // fails otherwise.
                            success = PopulateStandardLine(standardLine, objectToValidate, (Sage.Accounting.SOP.SOPOrderReturn)objectToValidate.OrderDTO.SageObject);

                            if (success)
                            {                                
                                // Confirm runs only when every population step succeeded. A failed
                                // line is left unconfirmed and the method returns false.
                                standardLine.Confirm();
                            }                            

                        } break;
                    case LineTypeEnum.EnumLineTypeCharge:
                        {
                            var additionalCharge = (SOPAdditionalChargeLine)objectToValidate.SageObject;
                            success = PopulateAdditionalChargesLine((Sage.Accounting.SOP.SOPOrderReturn)objectToValidate.OrderDTO.SageObject, additionalCharge, objectToValidate);
                        } break;
                    case LineTypeEnum.EnumLineTypeFreeText:
                        {
                            var freeTextLine = (SOPFreeTextLine)objectToValidate.SageObject;
                            success = PopulateFreeTextLine(freeTextLine, objectToValidate, (Sage.Accounting.SOP.SOPOrderReturn)objectToValidate.OrderDTO.SageObject);    
                        } break;
                    case LineTypeEnum.EnumLineTypeComment:
                        {
                            // No action required
                        }
                        break;
                }

                var sopOrder = (Sage.Accounting.SOP.SOPOrderReturn)objectToValidate.OrderDTO.SageObject;

                // Runs for every line type, comment lines included, and even after a population
                // step has failed.
                PopulateSpares(objectToValidate, (SOPOrderReturnLine)objectToValidate.SageObject);

                return success;
            }
            catch (SageAccountingException ex)
            {
                AddMessage(ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Acts only when fulfilment text is supplied and the order's user permission allows
        /// overriding the fulfilment method. Otherwise the line's method is left as it is and the
        /// result is true. Text the converter cannot map adds InvalidFulfilment with the text as a
        /// parameter.
        /// </summary>
        private bool ValidateFulfilment(SOPStandardItemLine standardLine, Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail.SalesOrderItemDTO orderItemDTO, SOPOrderReturn sopOrder)
        {
            if (!string.IsNullOrWhiteSpace(orderItemDTO.Fulfilment) && sopOrder.SOPUserPermission.OverrideFulfilmentMethod)
            {
                ConvertFulfilmentEnum c = new ConvertFulfilmentEnum();
                SOPOrderFulfilmentMethodEnum? srco = c.Convert(orderItemDTO.Fulfilment);
                if (srco == null)
                {
                    AddMessage("InvalidFulfilment", orderItemDTO.Fulfilment);
                    return false;
                }
                standardLine.FulfilmentMethod = srco.Value;
            }

            return true;
        }
        /// <summary>
        /// Fulfilment is checked first, and a failure there returns before anything else is set.
        /// Tax code and price failures after that only clear success, so later steps still run and
        /// several messages can be collected in one pass. RecalculateValues runs only when
        /// everything succeeded.
        /// </summary>
        private bool PopulateStandardLine(SOPStandardItemLine standardLine, Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail.SalesOrderItemDTO copyFrom, SOPOrderReturn sopOrder)
        {
            if (!ValidateFulfilment(standardLine, copyFrom, sopOrder))
            {
                return false;
            }

            bool success = true;



            // Units and quantity are handled only when a Unit is given. Without one, LineQuantity
            // is not copied either.
            if (!string.IsNullOrWhiteSpace(copyFrom.Unit))
            {

                // The selling unit is looked up only when the item's product group uses multiple
                // units for sell prices. In other cases the Unit text only gates the pricing-unit
                // and quantity steps below.
                if (standardLine.Item.ProductGroup.SellPricesUseMultUnits)
                {
                    StockItemUnit unit = _salesOrderSDAO.FindStockUnit(copyFrom.Unit, copyFrom.Code);
                    if (unit == null)
                    {
                        AddMessage("InvalidSellingUnit");
                        success = false;
                    }
                    else
                    {
                        standardLine.SellingUnit = unit;
                    }
                }

                // The pricing-unit lookup is skipped once the selling unit has failed. Both
                // failures use the same InvalidSellingUnit key.
                if (success)
                {
                    if (!string.IsNullOrWhiteSpace(copyFrom.SellingPriceUnit))
                    {
                        StockItemUnit unit = _salesOrderSDAO.FindStockUnit(copyFrom.SellingPriceUnit, copyFrom.Code);
                        if (unit == null)
                        {
                            AddMessage("InvalidSellingUnit");
                            success = false;
                        }
                        else
                        {
                            standardLine.PricingUnit = unit;
                        }
                    }

                }

                if (success)
                {
                    // Quantity is copied only when neither unit lookup failed.
                    standardLine.LineQuantity = (decimal)copyFrom.LineQuantity;
                }
            }

            if (!PopulateTaxCode(standardLine, copyFrom))
            {
                success = false;
            }

            if (!PopulateUnitPriceAndDiscount(sopOrder, false, standardLine, copyFrom))
            {
                success = false;
            }

            if (!ValidateFulfilment(standardLine, copyFrom, sopOrder))
            {
                return false;
            }


            if (copyFrom.RequestDeliveryDate != null)
            {
                // Date drops the time part, so only the calendar day is kept. The promised date
                // below is handled the same way.
                standardLine.RequestedDeliveryDate = copyFrom.RequestDeliveryDate.Value.Date;
            }
            if (copyFrom.PromiseDeliveryDate != null)
            {
                standardLine.PromisedDeliveryDate = copyFrom.PromiseDeliveryDate.Value.Date;
            }

            // Comments are applied whether or not the earlier steps succeeded.
            PopulatePickingListAndDespatchNote(standardLine, copyFrom);



            if (success)
            {
                standardLine.RecalculateValues();
            }

            return success;
        }

        /// <summary>
        /// ChargeValue is taken from UnitPrice when one is supplied. Passing true to
        /// PopulateUnitPriceAndDiscount skips discount handling. Price and tax both run even if the
        /// first fails. This path never calls RecalculateValues or Confirm.
        /// </summary>
        private bool PopulateAdditionalChargesLine(SOPOrderReturn sopOrder, SOPAdditionalChargeLine additionalCharge, SalesOrderItemDTO copyFrom)
        {

            bool success = true;

            if (copyFrom.UnitPrice != null)
            {
                additionalCharge.ChargeValue = copyFrom.UnitPrice.Value;
            }

            if (!PopulateUnitPriceAndDiscount(sopOrder, true, additionalCharge, copyFrom))
            {
                success = false;
            }

            if (!PopulateTaxCode(additionalCharge, copyFrom))
            {
                success = false;
            }

            PopulatePickingListAndDespatchNote(additionalCharge, copyFrom);

            return success;
        }

        private bool PopulateFreeTextLine(SOPFreeTextLine freeTextLine, SalesOrderItemDTO copyFrom, SOPOrderReturn sopOrder)
        {
            // The price result is kept, but the confirmation and tax steps still run after a price
            // failure.
            bool success = PopulateUnitPriceAndDiscount(sopOrder, false, freeTextLine, copyFrom);

            // Confirmation
            if (sopOrder.SOPUserPermission.OverrideConfirmationMethod && !string.IsNullOrWhiteSpace(copyFrom.ConfirmationRequired))
            {
                freeTextLine.ConfirmationIntentType = _salesOrderSDAO.FindConfirmationValue(copyFrom.ConfirmationRequired);
            }
            else if (sopOrder.SOPLedger.Setting.DefaultFreeTextConfirmIntent != freeTextLine.ConfirmationIntentType)
            {
                freeTextLine.ConfirmationIntentType = sopOrder.SOPLedger.Setting.DefaultFreeTextConfirmIntent;
            }


            // Picking List and Despatch Note are associated with confirmation type
            // If set to manual then we need to apply the picking list and despatch note
            if (freeTextLine.ConfirmationIntentType == SOPConfirmationIntentEnum.MustConfirmIfNotExported ||
                freeTextLine.ConfirmationIntentType == SOPConfirmationIntentEnum.Manual)
            {
                // Picking Lists Comments
                PopulatePickingListAndDespatchNote(freeTextLine, copyFrom);
            }

            if (!PopulateTaxCode(freeTextLine, copyFrom))
            {
                success = false;
            }

            if (success)
            {
                freeTextLine.RecalculateValues();
            }
            return success;
        }

        /// <summary>
        /// Only non-blank values overwrite the comments. Blank input leaves the existing comments
        /// in place and cannot clear them.
        /// </summary>
        private void PopulatePickingListAndDespatchNote(SOPOrderReturnLine sopLine, SalesOrderItemDTO copyFrom)
        {
            if (!string.IsNullOrWhiteSpace(copyFrom.PickingList))
            {
                sopLine.PickingListComment = copyFrom.PickingList;
            }

            if (!string.IsNullOrWhiteSpace(copyFrom.DespatchNote))
            {
                sopLine.DespatchNoteComment = copyFrom.DespatchNote;
            }
        }
        /// <summary>
        /// A blank tax code keeps the line's current code and counts as success. The lookup result
        /// is read back from the line after assignment to decide whether the code was valid.
        /// </summary>
        private bool PopulateTaxCode(SOPOrderReturnLine sopLine, SalesOrderItemDTO copyFrom)
        {
            if (!string.IsNullOrWhiteSpace(copyFrom.TaxCode))
            {
                sopLine.TaxCode = GetTaxCode(copyFrom.TaxCode);
                if (sopLine.TaxCode == null)
                {
                    AddMessage("InvalidTaxCode");
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Served from the cache when present. Otherwise the DAO is asked and only a non-null
        /// result is cached.
        /// </summary>
        private TaxCode GetTaxCode(string code)
        {
            if (_taxCodesCache.ContainsKey(code)) return _taxCodesCache[code];
            var taxCode = _taxCodesAndTypesSDAO.GetTaxCode(code);
            if (taxCode != null) _taxCodesCache.Add(code, taxCode);

            return taxCode;
        }


        /// <summary>
        /// The price is written when the DTO's LineType is AdditionalCharge, or when the user may
        /// override prices and a price was supplied. For an additional charge without a price, 0 is
        /// written back into the DTO and then onto the line. Ex20319Exception is registered as an
        /// allowable warning for this line before the price setter runs.
        /// </summary>
        private bool PopulateUnitPriceAndDiscount(SOPOrderReturn sopOrder, bool isAdditionalLine, SOPOrderReturnLine sopOrderLine, SalesOrderItemDTO copyFrom)
        {
            if (copyFrom.LineType == LineType.AdditionalCharge || (sopOrder.SOPUserPermission.OverridePricesDiscounts && copyFrom.UnitPrice != null))
            {
                //!!! SAGE ISSUE - changing this before calling Confirm will not result in a revalidation (and therefor updating) of the UseUnitPrice flag.
                if (copyFrom.LineType == LineType.AdditionalCharge)
                {
                    if (copyFrom.UnitPrice == null)
                    {
                        copyFrom.UnitPrice = 0;
                    }
                    
                }
                Application.AllowableWarnings.Add(sopOrderLine, typeof(Ex20319Exception));
                sopOrderLine.UnitSellingPrice = (decimal)copyFrom.UnitPrice;
            }

            // Cost price needs the override permission and a value greater than zero. Zero or
            // negative costs are ignored without a message.
            if (sopOrder.SOPUserPermission.OverrideCostPrice)
            {
                if (copyFrom.UnitCost != null)
                {
                    if (copyFrom.UnitCost > 0)
                    {
                        sopOrderLine.CostPrice = (decimal)copyFrom.UnitCost;
                    }
                }

            }

            // After trimming, a trailing percent sign selects a percentage, so " 12.5% " sets
            // UnitDiscountPercent to 12.5. Plain "3" sets UnitDiscountValue to 3. Text that does
            // not parse, such as "abc%", adds InvalidUseOfDiscount and returns false before either
            // property is set. By then the price and cost above have already been applied.
            if (!isAdditionalLine && !string.IsNullOrWhiteSpace(copyFrom.UnitDiscount))
            {
                Application.AllowableWarnings.Add(sopOrderLine, typeof(Ex20320Exception));
                var onePercent = copyFrom.UnitDiscount.Trim().EndsWith("%");

                var discountString = onePercent ? copyFrom.UnitDiscount.Trim().Substring(0, copyFrom.UnitDiscount.Trim().Length - 1) : copyFrom.UnitDiscount;
                
                decimal discountValue;
                // decimal.TryParse uses the current culture, so the decimal separator depends on
                // the server's culture settings.
                if (!decimal.TryParse(discountString, out discountValue))
                {
                    AddMessage("InvalidUseOfDiscount");
                    return false;
                }

                if (onePercent)
                {
                    sopOrderLine.UnitDiscountPercent = Convert.ToDecimal(discountString);
                }
                else
                {
                    sopOrderLine.UnitDiscountValue = Convert.ToDecimal(copyFrom.UnitDiscount);
                }
            }

            return true;
        }
        
        /// <summary>
        /// Each spare field is copied only when the DTO value is non-null, so omitted values keep
        /// whatever the Sage line holds. An empty spare text is non-null and does overwrite.
        /// </summary>
        private void PopulateSpares(SalesOrderItemDTO objectToValidate, SOPOrderReturnLine standardLine)
        {
            if (objectToValidate.SpareDate1 != null)
            {
                standardLine.SpareDate1 = (DateTime) objectToValidate.SpareDate1;
            }

            if (objectToValidate.SpareDate2 != null)
            {
                standardLine.SpareDate2 = (DateTime)objectToValidate.SpareDate2;
            }

            if (objectToValidate.SpareDate3 != null)
            {
                standardLine.SpareDate3 = (DateTime)objectToValidate.SpareDate3;
            }


            if (objectToValidate.SpareText1 != null)
            {
                standardLine.SpareText1 = objectToValidate.SpareText1;
            }

            if (objectToValidate.SpareText2 != null)
            {
                standardLine.SpareText2 = objectToValidate.SpareText2;
            }

            if (objectToValidate.SpareText3 != null)
            {
                standardLine.SpareText3 = objectToValidate.SpareText3;
            }


            if (objectToValidate.SpareBit1 != null)
            {
                standardLine.SpareBit1 = (bool)objectToValidate.SpareBit1;
            }

            if (objectToValidate.SpareBit2 != null)
            {
                standardLine.SpareBit2 = (bool)objectToValidate.SpareBit2;
            }

            if (objectToValidate.SpareBit3 != null)
            {
                standardLine.SpareBit3 = (bool)objectToValidate.SpareBit3;
            }


            if (objectToValidate.SpareNumber1 != null)
            {
                standardLine.SpareNumber1 = (decimal)objectToValidate.SpareNumber1;
            }

            if (objectToValidate.SpareNumber2 != null)
            {
                standardLine.SpareNumber2 = (decimal)objectToValidate.SpareNumber2;
            }

            if (objectToValidate.SpareNumber3 != null)
            {
                standardLine.SpareNumber3 = (decimal)objectToValidate.SpareNumber3;
            }
        }

        /// <summary>
        /// Empties the tax code cache, so the next lookups go back to the DAO.
        /// </summary>
        public override void Reset()
        {
            _taxCodesCache.Clear();
        }
    }
}
