/*
 * Validates an additional-charge order line DTO and copies its values onto the Sage additional
 * charge line held in its SageObject. ValidateLine first looks up the stored charge by code, and
 * if none matches it returns false at once, since later steps read that stored charge. Otherwise
 * the description, tax code, prices and nominal specification are each applied. A failing step
 * marks the line invalid but the remaining steps still run. PopulateDefaultNominalCodes takes the
 * nominal account either from the customer or from the stored charge's nominal code.
 */
using System;
using System.Linq;
using System.Linq.Expressions;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.SOP;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Details
{
    public class AdditionalChargeLineTypeValidator : ItemLineTypeBaseValidator<OrderAdditionalChargeDTO>
    {
        public AdditionalChargeLineTypeValidator(
            IValidatorServiceAggregate validatorServiceAggregate,
            ISOPDAOBase salesOrderSdao,
            ITaxCodesAndTypesSDAO taxSdao)
            : base(
                  validatorServiceAggregate,
                  salesOrderSdao,
                  taxSdao)
        {

        }

        /// <summary>
        /// Ties this validator to additional-charge lines.
        /// </summary>
        protected override LineType ValidatorFor { get { return LineType.AdditionalCharge; } }

        protected override void PopulateDefaultNominalCodes(OrderAdditionalChargeDTO salesOrderLine, SOPOrderReturnLine sopLine, SOPSetting sopSetting)
        {
            // With the setting on, the customer's defaults are used; otherwise reference, cost
            // centre and department come from the stored charge's own nominal code.
            if (sopSetting.UseSameCCDeptAsCustomer)
            {
                PopulateCustomerDefaultNominalCodes(salesOrderLine, sopLine);
            }
            else
            {
                // The cast requires sopLine to be a SOPAdditionalChargeLine, and StoredCharge must
                // already be set, as PopulateAdditionalCharge does.
                salesOrderLine.NominalAccountDTO.AccountReference = ((SOPAdditionalChargeLine)sopLine).StoredCharge.NominalCode.NominalSpecification.Reference;
                salesOrderLine.NominalAccountDTO.CostCentre = ((SOPAdditionalChargeLine)sopLine).StoredCharge.NominalCode.NominalSpecification.CostCentre;
                salesOrderLine.NominalAccountDTO.Department = ((SOPAdditionalChargeLine)sopLine).StoredCharge.NominalCode.NominalSpecification.Department;
            }
        }

        protected override bool ValidateLine(OrderAdditionalChargeDTO objectToValidate)
        {
            bool returnValue = true;

            SOPAdditionalChargeLine additionalChargeLine = (SOPAdditionalChargeLine)objectToValidate.SageObject;

            // A failed lookup leaves StoredCharge unset, so the method returns before any step
            // that reads it.
            returnValue = PopulateAdditionalCharge(additionalChargeLine, objectToValidate);

            if (!returnValue)
            {
                return returnValue;
            }

            // Each later step only clears returnValue, so a failure in one does not skip the
            // others.
            if (!PopulateItemDescription(additionalChargeLine, objectToValidate))
                returnValue = false;

            if (!PopulateTaxCode(additionalChargeLine, objectToValidate))
                returnValue = false;

            if (!PopulatePrices(additionalChargeLine, objectToValidate))
                returnValue = false;

            if (!SetNominalSpecification(objectToValidate, additionalChargeLine))
                returnValue = false;

            return returnValue;
        }

        private bool PopulateItemDescription(SOPAdditionalChargeLine additionalChargeLine, OrderAdditionalChargeDTO objectToValidate)
        {
            // An empty or whitespace-only description such as "  " falls back to the stored
            // charge's name.
            if (objectToValidate.ItemDescription != null && !String.IsNullOrWhiteSpace(objectToValidate.ItemDescription))
            {
                additionalChargeLine.ItemDescription = objectToValidate.ItemDescription;
            }
            else
            {
                additionalChargeLine.ItemDescription = additionalChargeLine.StoredCharge.Name;
            }

            // Never fails, so it cannot make the line invalid.
            return true;
        }

        private bool PopulateAdditionalCharge(SOPAdditionalChargeLine additionalChargeLine, OrderAdditionalChargeDTO objectToValidate)
        {
            bool returnValue = true;

            SOPAdditionalCharges additionalCharges = new SOPAdditionalCharges();
            // Filters the charges on the DTO's code and takes the first result; a null result is
            // treated as no match.
            additionalCharges.Query.Filters.Add(new Filter("Code", objectToValidate.Code));
            SOPAdditionalCharge additionalCharge = additionalCharges.First;

            if (additionalCharge == null)
            {
                // The unmatched code goes into MessageParameters before the InvalidCode message is
                // added.
                MessageParameters = new string[] { objectToValidate.Code }.ToList();
                AddMessage("InvalidCode", (string)null);
                returnValue = false;
            }

            if (!returnValue)
            {
                return returnValue;
            }

            additionalChargeLine.StoredCharge = additionalCharge;

            return returnValue;
        }

        private bool PopulatePrices(SOPAdditionalChargeLine additionalCharge, OrderAdditionalChargeDTO objectToValidate)
        {
            // A null UnitPrice leaves ChargeValue unchanged.
            if (objectToValidate.UnitPrice.HasValue)
            {
                additionalCharge.ChargeValue = objectToValidate.UnitPrice.Value;
            }

            if (objectToValidate.UnitCost.HasValue)
            {
                // Only a positive cost is applied; for example a UnitCost of 0 or -5 leaves
                // CostPrice as it was.
                if (objectToValidate.UnitCost.Value > 0)
                {
                    additionalCharge.CostPrice = objectToValidate.UnitCost.Value;
                }
            }

            // Always returns true, so prices never make the line invalid.
            return true;
        }
    }
}
