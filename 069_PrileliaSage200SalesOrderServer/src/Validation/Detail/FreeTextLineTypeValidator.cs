using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Microsoft.VisualBasic.CompilerServices;
using Sage.Accounting;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.SalesOrder.Server.Validation.Detail
{
    //***********************************************************
    // This class  is used only for those objects of type OrderFreeTextDTO 
    // which has its lineType = FreeText.
    //************************************************************
    public class FreeTextLineTypeValidator : ItemLineTypeBaseValidator<OrderFreeTextDTO>
    {
        protected override LineType ValidatorFor
        {
            get
            {
                return LineType.FreeText;
            }
        }

        protected override bool ValidateLine(OrderFreeTextDTO objectToValidate)
        {
            bool isValid = true;
            //*******************************************************************************
            // Get the DataProviders Or class instances needed to access the database
            //********************************************************************************
            SOPFreeTextLine freeTextLine = (SOPFreeTextLine)objectToValidate.SageObject;

            //*************************************************************
            //Item code/description and Line quantity are the required fields
            //*********************************************************
            isValid = PopulateRequiredData(freeTextLine, objectToValidate);
            // Without a description and a non-zero quantity the later pricing and discount steps
            // have nothing valid to work on, so they are skipped.
            if (!isValid)
            {
                return false;
            }

            // The owning order supplies the ledger settings and the user's permissions used by the
            // following steps.
            SOPOrderReturn sopOrder = (SOPOrderReturn)objectToValidate.OrderDTO.SageObject;

            //******************************************************************************
            // Now Check if there is valid tax code mentioned in the comm;ng DTO.
            //*********************************************************************************
            if (!PopulateTaxCode(freeTextLine, objectToValidate))
                isValid = false;
            
            //************************************************************************************
            // Now we have taxcode in our SOP document detail DTO. And Now check
            // if User has provided any price details to the order detail DTO.
            //*************************************************************************************
            if (!PopulatePrices(sopOrder, freeTextLine, objectToValidate))
                isValid = false;

            //***********************************************************************************
            // Now our Order detail DTO has Item, Tax and Price details. There are bunch
            // of other details which can be provided in the Order Line DTO. The additional functionality
            // which we are going to provide is to allow user to have discounts in perentage.
            //*************************************************************************************
            if(!PopulateDiscount(sopOrder,freeTextLine, objectToValidate))
                isValid = false;

            //**************************************************************
            // Step Set the Confirmation intent type. 
            //***************************************************************
            if (!PopulateConfirmationType(freeTextLine, objectToValidate, sopOrder))
                isValid = false;

            //************************************************************
            // Ensure Nominal Account value is valid if one has been supplied - If not, use default
            //*************************************************************
            if (!SetNominalSpecification(objectToValidate, freeTextLine))
                isValid = false;

            //*************************************************
            // Lastly let the SOP line object recalculate all the prices based on the changes.
            //***************************************************
            PopulateDates(freeTextLine, objectToValidate);
            // Runs even when an earlier step failed, and runs again after PopulateConfirmationType
            // for Collect or Despatch lines; repeating it only re-applies the same values.
            PopulatePickingListAndDespatchNote(freeTextLine, objectToValidate);

            // Values are recalculated only when every step passed, so a partly populated line is
            // not recalculated.
            if (isValid)
            {
                ((SOPTradeLine)freeTextLine).RecalculateValues();
            }
            
            return isValid;
        }

        //**********************************************
        // This method is used to populate item description and line quantity which user has
        // entered in the web page.
        //**********************************************
        private bool PopulateRequiredData(SOPFreeTextLine freeTextLine, OrderFreeTextDTO objectToValidate)
        {

            bool isValid = true;
                    
            if (!ValidateItemDescription(objectToValidate.ItemDescription))
                isValid = false;
            // Both checks run so both messages can be reported, but the DTO is copied onto the
            // line only if both pass.
            if (!ValidateLineQuantity(objectToValidate.LineQuantity))
            {
                return false;
            }
            if (!isValid)
                return isValid;

            freeTextLine.ItemDescription = objectToValidate.ItemDescription;
            // A quantity of 2.5 becomes 2.5m; a double with more digits than decimal keeps may be
            // rounded.
            freeTextLine.LineQuantity = (decimal)objectToValidate.LineQuantity;
            return isValid;
        }
            
        private bool ValidateItemDescription(string itemDescription)
        {
            if (string.IsNullOrWhiteSpace(itemDescription))
            {
                AddMessage("ItemDescriptionRequired", null);
                return false;
            }
            return true;
        }

        protected bool ValidateLineQuantity(double? lineQuantity)
        {
            // Zero is rejected but negative quantities pass.
            if (!lineQuantity.HasValue || lineQuantity.Value == 0)
            {
                AddMessage("LineQuantityRequired", null);
                return false;
            }
            return true;
        }

        //**************************************************************
        // This method is used for setting the confirmation intent of the order detail DTO.
        //***************************************************************
        private bool PopulateConfirmationType(SOPFreeTextLine freeTextLine, OrderFreeTextDTO copyFrom, SOPOrderReturn sopOrder)
        {
            bool isValid = true;
            SOPConfirmationIntentEnum setting = (sopOrder.SOPLedger.Setting.DefaultFreeTextConfirmIntent);

            // The caller's value is used only when the user may override the confirmation method;
            // otherwise the ledger's free text default is applied.
            if (sopOrder.SOPUserPermission.OverrideConfirmationMethod && !string.IsNullOrWhiteSpace(copyFrom.ConfirmationRequired))
            {
                freeTextLine.ConfirmationIntentType = SalesOrderSDAO.FindConfirmationValue(copyFrom.ConfirmationRequired);
            }
            else if(setting != freeTextLine.ConfirmationIntentType)
            {
                freeTextLine.ConfirmationIntentType = setting;
            }
            // Picking list and despatch note comments are applied here only for Collect or
            // Despatch intents.
            if (freeTextLine.ConfirmationIntentType == SOPConfirmationIntentEnum.Collect
                || freeTextLine.ConfirmationIntentType == SOPConfirmationIntentEnum.Despatch)
            {
                PopulatePickingListAndDespatchNote(freeTextLine, copyFrom);
            }

            return isValid;
        }

        //**********************************************************************************
        // An important piece of functionality we need to provide is ability for the user to provide discount
        // in percentage. So we need to do some formatting and lookup of accounts classes to get the setting
        // about if user has supplied discount value in percentage  and how we need to convert it in a valid discount value
        // which Sage will accept and perform the calculations accordingly.
        //************************************************************************************
        protected bool PopulateDiscount(SOPOrderReturn sopOrder, SOPOrderReturnLine sopOrderLine, OrderFreeTextDTO copyFrom)
        {
            //***************************************************************************************
            // If user has supplied discount and has the permissions to set the discount then do the required handling
            // of the discount. Here we will handle discounts in percentages. 
            //*************************************************************************************
            if (!string.IsNullOrWhiteSpace(copyFrom.UnitDiscount) && sopOrder.SOPUserPermission.OverridePricesDiscounts)
            {
                // These locals are read but not used afterwards.
                decimal UnitDiscountPercent = sopOrderLine.UnitDiscountPercent;
                decimal UnitDiscountValue = sopOrderLine.UnitDiscountValue;

                //Throw a warning that SOP Order line discount has overridden the stock discount setting
                Application.AllowableWarnings.Add(sopOrderLine, typeof(Ex20320Exception));

                // allowed accepted formats: "999.99" or "999.99%" (handle trailing % sign)
                var isPercentage = copyFrom.UnitDiscount.Trim().EndsWith("%");
                // "12.5%" becomes "12.5" and sets the percentage; "12.5" sets a money value per
                // unit. Without a trailing % sign the text is parsed untrimmed.
                var trimmedUnitDiscount = isPercentage
                    ? copyFrom.UnitDiscount.Trim().Substring(0, copyFrom.UnitDiscount.Trim().Length - 1)
                    : copyFrom.UnitDiscount;

                decimal discountDecimalValue;

                // If string is not a valid input well it's not allowed
                if (!decimal.TryParse(trimmedUnitDiscount, out discountDecimalValue))
                {
                    // Text that does not parse after removing the % sign, such as "abc" or "%",
                    // fails the whole line.
                    AddMessage("InvalidUseOfDiscount", null);
                    return false;
                }

                // The value is parsed a second time here with the VB conversion; TryParse above
                // has already checked it.
                if (isPercentage)
                    sopOrderLine.UnitDiscountPercent = Conversions.ToDecimal(trimmedUnitDiscount);
                else
                    sopOrderLine.UnitDiscountValue = Conversions.ToDecimal(copyFrom.UnitDiscount);
            }
            return true;
        }

        //*********************************************************
        //This method is used for setting the unit price and cost  of an order detail DTO
        //*********************************************************
        protected virtual bool PopulatePrices(
           SOPOrderReturn sopOrder, SOPOrderReturnLine sopOrderLine, OrderFreeTextDTO copyFrom)
        {
            //If the user has provided the unit price then set it up for the order detail DTO.
            if (copyFrom.UnitPrice.HasValue)
            {
                //Since this is a free text  line , we are going to throw a warning that
                // setting the value of unit price manually has overriden the stock price setting.
                Application.AllowableWarnings.Add(sopOrderLine, typeof(Ex20319Exception));

                //Now set the unit selling price.
                sopOrderLine.UnitSellingPrice = copyFrom.UnitPrice.Value;
            }

            //******************************************************************************
            //User can override the selling price to be negative(i.e for free giveaway) 
            //We are going to consider cost price only if the selling price is greater than zero.
            //*******************************************************************************
            if (sopOrderLine.UnitSellingPrice >= 0)
            {
                // A line with a negative selling price keeps its existing cost; a cost of zero or
                // less is also ignored.
                if (copyFrom.UnitCost.HasValue)
                {
                    if (copyFrom.UnitCost.Value > 0)
                        sopOrderLine.CostPrice = copyFrom.UnitCost.Value;
                }
            }
            return true;
        }

        //***********************************************************
        // This method is used fo setting the picking list note and despatch note.
        //************************************************************
        protected void PopulatePickingListAndDespatchNote(SOPOrderReturnLine sopLine, OrderFreeTextDTO copyFrom)
        {
            // Blank text never clears an existing comment.
            if (!string.IsNullOrWhiteSpace(copyFrom.PickingList))
                sopLine.PickingListComment = copyFrom.PickingList;
            if (!string.IsNullOrWhiteSpace(copyFrom.DespatchNote))
                sopLine.DespatchNoteComment = copyFrom.DespatchNote;
        }

        //**************************************************
        //This method is used for setting the requested and promised delivery date on the sopOrderLine
        //**************************************************
        protected void PopulateDates(SOPOrderReturnLine sopLine, OrderFreeTextDTO copyFrom)
        {
            // The time part is dropped, so 14:30 on a given day is stored as midnight of that day.
            if (copyFrom.RequestDeliveryDate.HasValue)
                sopLine.RequestedDeliveryDate = copyFrom.RequestDeliveryDate.Value.Date;
            if (copyFrom.PromiseDeliveryDate.HasValue)
                sopLine.PromisedDeliveryDate = copyFrom.PromiseDeliveryDate.Value.Date;
        }
    }
}
