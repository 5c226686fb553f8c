/*
 * Validates a free-text sales order line DTO and copies its values onto the Sage free-text line
 * held in its SageObject. ValidateLine checks the description and quantity first and stops if
 * either fails. Otherwise it runs the tax code, price, discount, confirmation and nominal steps in
 * turn, and each step records its own messages, so one call reports every failure. Dates and
 * picking list or despatch note comments are copied whatever the outcome, and the line's values
 * are recalculated only when every step succeeded. The casts require both the line and its order
 * to already carry their Sage objects.
 */
using Sage.Accounting.SOP;
using System;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Exceptions.Financials;
using Sage.Accounting.Exceptions.Commercials;
using Sage.Accounting.Financials;
using Sage.Accounting.TaxModule;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Details
{
    public abstract class FreeTextLineTypeValidator<T> : ItemLineTypeBaseValidator<T> where T : OrderFreeTextDTO
    {
        protected FreeTextLineTypeValidator(IValidatorServiceAggregate validatorServiceAggregate, ISOPDAOBase salesOrderSdao, ITaxCodesAndTypesSDAO taxSdao) : base(validatorServiceAggregate, salesOrderSdao, taxSdao) {}

        /// <summary>
        /// LineBaseValidator compares this with each DTO's LineType and treats lines of any other
        /// type as valid without touching them.
        /// </summary>
        protected override LineType ValidatorFor => LineType.FreeTextItem;

        protected override bool ValidateLine(T objectToValidate)
        {
            var sageObject = objectToValidate.SageObject;

            var freeTextLine = (SOPFreeTextLine)sageObject;

            // A rejected description or quantity returns at once, so none of the later steps run
            // on such a line.
            var dataAreValid = PopulateRequiredData(freeTextLine, objectToValidate);

            if (!dataAreValid)
            {
                return false;
            }

            var sopOrder = (SOPOrderReturn)objectToValidate.OrderDTO.SageObject;

            // The checks from here on do not return early; a failure only clears the flag, so
            // every faulty field adds its own message in a single pass.
            if (!PopulateTaxCode(freeTextLine, objectToValidate))
            {
                dataAreValid = false;
            }

            if (!PopulatePrices(sopOrder, freeTextLine, objectToValidate))
            {
                dataAreValid = false;
            }

            if (!PopulateDiscount(sopOrder, freeTextLine, objectToValidate))
            {
                dataAreValid = false;
            }


            if (!PopulateConfirmationType(freeTextLine, objectToValidate, sopOrder))
            {
                dataAreValid = false;
            }

            if (!SetNominalSpecification(objectToValidate, freeTextLine))
            {
                dataAreValid = false;
            }

            // These two steps cannot fail and run even after earlier failures, so the picking list
            // and despatch note comments are copied here for every confirmation type.
            PopulateDates(freeTextLine, objectToValidate);
            PopulatePickingListAndDespatchNote(freeTextLine, objectToValidate);

            if (dataAreValid)
            {
                // Recalculation happens only after every value above was applied without a
                // rejection, so it never works from a partly rejected line.
                freeTextLine.RecalculateValues();   
            }

            return dataAreValid;
        }

        private bool PopulateRequiredData(SOPFreeTextLine freeTextLine, OrderFreeTextDTO objectToValidate)
        {
            // The description is checked before the quantity, so a line missing both still records
            // both messages even though the quantity failure returns straight away.
            var result = true;

            if (!ValidateItemDescription(objectToValidate.ItemDescription))
            {
                result = false;
            }

            if (!ValidateLineQuantity(objectToValidate.LineQuantity))
            {
                return false;
            }

            if (!result)
            {
                return false;
            }

            freeTextLine.ItemDescription = objectToValidate.ItemDescription;
            // Ex20284Exception is registered as an allowable warning on this line before the
            // quantity is assigned, so the assignment that follows falls under it.
            Sage.Accounting.Application.AllowableWarnings.Add(freeTextLine, typeof(Ex20284Exception));
            // The value is known to be non-null and non-zero here; negative quantities reach this
            // point because only null and zero are rejected.
            freeTextLine.LineQuantity = (decimal)objectToValidate.LineQuantity.Value;

            return true;
        }

        private bool ValidateItemDescription(string itemDescription)
        {
            if (string.IsNullOrWhiteSpace(itemDescription))
            {
                AddMessage("ItemDescriptionRequired");
                return false;
            }

            return true;
        }

        protected bool ValidateLineQuantity(double? lineQuantity)
        {
            // Only null and exactly zero fail, so 0.5 and -2 both pass.
            if (!lineQuantity.HasValue || lineQuantity.Value == 0)
            {
                AddMessage("LineQuantityRequired");
                return false;
            }

            return true;
        }

        private bool PopulateConfirmationType(SOPFreeTextLine freeTextLine, OrderFreeTextDTO copyFrom, SOPOrderReturn sopOrder)
        {
            // A DTO value is used only when the user may override the confirmation method.
            // Otherwise, including when a value was supplied without that permission, the ledger's
            // default free-text intent is put back on the line.
            if (sopOrder.SOPUserPermission.OverrideConfirmationMethod && !string.IsNullOrWhiteSpace(copyFrom.ConfirmationRequired))
            {
                freeTextLine.ConfirmationIntentType = SalesOrderSDAO.FindConfirmationValue(copyFrom.ConfirmationRequired);
            }
            else if (sopOrder.SOPLedger.Setting.DefaultFreeTextConfirmIntent != freeTextLine.ConfirmationIntentType)
            {
                freeTextLine.ConfirmationIntentType = sopOrder.SOPLedger.Setting.DefaultFreeTextConfirmIntent;
            }

            // Despatch note and picking list must be set after the confirmation intent type value
            if (freeTextLine.ConfirmationIntentType == SOPConfirmationIntentEnum.ltSOPConfNoRequired || freeTextLine.ConfirmationIntentType == SOPConfirmationIntentEnum.ltSOPConfByFax)
            {
                // Runs only for the no-confirmation and fax intents; ValidateLine copies the same
                // comments again afterwards for all intents.
                PopulatePickingListAndDespatchNote(freeTextLine, copyFrom);
            }

            return true;
        }

        protected bool PopulateDiscount(SOPOrderReturn sopOrder, SOPOrderReturnLine sopOrderLine, OrderFreeTextDTO copyFrom)
        {
            // A blank discount, or a user without the override-prices-and-discounts permission,
            // leaves the line's discount unchanged and counts as success.
            if (string.IsNullOrWhiteSpace(copyFrom.UnitDiscount) || !sopOrder.SOPUserPermission.OverridePricesDiscounts)
            {
                return true;
            }

            var currentDiscountPercentage = sopOrderLine.UnitDiscountPercent;
            var currentDiscountValue = sopOrderLine.UnitDiscountValue;

            Sage.Accounting.Application.AllowableWarnings.Add(sopOrderLine, typeof(Ex20320Exception));

            // A trailing % marks a percentage. For example, "12.5%" is trimmed to "12.5" and sets
            // UnitDiscountPercent to 12.5, while "3" sets UnitDiscountValue to 3. "abc%" becomes
            // "abc", fails the parse and is rejected.
            bool isPercent = copyFrom.UnitDiscount.Trim().EndsWith("%");
            string unitDiscount = isPercent ? copyFrom.UnitDiscount.Trim().Substring(0, copyFrom.UnitDiscount.Trim().Length - 1) : copyFrom.UnitDiscount;

            // The parse only checks the format; its result is discarded and the text is converted
            // again below.
            if (!decimal.TryParse(unitDiscount, out decimal _))
            {
                AddMessage("InvalidUseOfDiscount");
                return false;
            }

            // The percent branch converts the trimmed text without its %, while the value branch
            // converts the original untrimmed string.
            if (isPercent)
                sopOrderLine.UnitDiscountPercent = Microsoft.VisualBasic.CompilerServices.Conversions.ToDecimal(unitDiscount);
            else
                sopOrderLine.UnitDiscountValue = Microsoft.VisualBasic.CompilerServices.Conversions.ToDecimal(copyFrom.UnitDiscount);

            return true;
        }

        protected virtual bool PopulatePrices(SOPOrderReturn sopOrder, SOPOrderReturnLine sopOrderLine, OrderFreeTextDTO copyFrom)
        {
            if (copyFrom.UnitPrice.HasValue)
            {
                // Ex20319Exception is registered as allowable on the line just before the supplied
                // price is written.
                Sage.Accounting.Application.AllowableWarnings.Add(sopOrderLine, typeof(Ex20319Exception));
                sopOrderLine.UnitSellingPrice = copyFrom.UnitPrice.Value;
            }

            // Cost is written only when the supplied cost is positive and the selling price, after
            // any change above, is not negative. For example, price 10 with cost 6 sets cost 6,
            // while cost 0 or price -1 leaves the cost unchanged.
            if (sopOrderLine.UnitSellingPrice >= 0 && copyFrom.UnitCost.HasValue && copyFrom.UnitCost.Value > 0)
            {
                sopOrderLine.CostPrice = copyFrom.UnitCost.Value;
            }

            return true;
        }

        protected void PopulatePickingListAndDespatchNote(SOPOrderReturnLine sopLine, OrderFreeTextDTO copyFrom)
        {
            // Blank or whitespace values leave the line's existing comment in place rather than
            // clearing it.
            if (!string.IsNullOrWhiteSpace(copyFrom.PickingList))
            {
                sopLine.PickingListComment = copyFrom.PickingList;
            }

            if (!string.IsNullOrWhiteSpace(copyFrom.DespatchNote))
            {
                sopLine.DespatchNoteComment = copyFrom.DespatchNote;
            }
        }

        protected void PopulateDates(SOPOrderReturnLine sopLine, OrderFreeTextDTO copyFrom)
        {
            if (copyFrom.RequestDeliveryDate.HasValue)
            {
                // Only the date part is kept, so any time of day sent with the request is dropped.
                sopLine.RequestedDeliveryDate = copyFrom.RequestDeliveryDate.Value.Date;
            }

            if (copyFrom.PromiseDeliveryDate.HasValue)
            {
                sopLine.PromisedDeliveryDate = copyFrom.PromiseDeliveryDate.Value.Date;
            }
        }

        protected override void PopulateDefaultNominalCodes(T salesOrderLine, SOPOrderReturnLine sopLine, SOPSetting sopSetting)
        {
            // Free-text lines take their default nominal account, cost centre and department from
            // the order's customer.
            PopulateCustomerDefaultNominalCodes(salesOrderLine, sopLine);
        }
    }
}
