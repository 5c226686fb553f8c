using System.Linq;
using Sage.Accounting.DataAccess;
using Sage.Accounting.Exceptions;
using Sage.ObjectStore;
using Sage.Accounting;
using Sage.Accounting.Common;
using Sage.Accounting.SOP;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Sage200.SalesOrder.Server.Validation.Detail
{
    //***********************************************************
    // This class  is used for only those objects of type OrderAdditionalChargeDTO 
    // which has its lineType = AdditionalCharge.
    //************************************************************
    public class AdditionalChargeLineTypeValidator : ItemLineTypeBaseValidator<OrderAdditionalChargeDTO>
    {
        protected override LineType ValidatorFor
        {
            get
            {
                return LineType.AdditionalCharge;
            }
        }

        // copy from DTO, copy to SOP object.
        protected override bool ValidateLine(OrderAdditionalChargeDTO objectToValidate)
        {
            bool isValid = true;

            // The Sage line object is expected to already be attached to the DTO as an additional
            // charge line; any other type makes this cast throw.
            SOPAdditionalChargeLine subFormAdditionalChargeLine = (SOPAdditionalChargeLine)objectToValidate.SageObject;

            // The stored charge must be found first because the description fallback reads
            // StoredCharge.Name, so an unknown code stops here with no further messages.
            isValid = PopulateAdditionalCharge(subFormAdditionalChargeLine, objectToValidate);
			if (!isValid)
			{
				return isValid;
			}

            // The remaining steps all run even when one fails, so every problem on the line is
            // reported in one pass.
            if (!PopulateItemDescription(subFormAdditionalChargeLine, objectToValidate))
                isValid = false;

            if (!PopulateTaxCode(subFormAdditionalChargeLine, objectToValidate))
                isValid = false;

            if (!PopulatePrices(subFormAdditionalChargeLine, objectToValidate))
                isValid = false;

            if (!SetNominalSpecification(objectToValidate, subFormAdditionalChargeLine))
                isValid = false;

            return isValid;
        }

      
        //****************************************************************
        // This method is used to populate description which user has type in the web portal OR Default 
        // value from additional charge which user has selected.
        //*****************************************************************
        private bool PopulateItemDescription(SOPAdditionalChargeLine additionalChargeLine, OrderAdditionalChargeDTO objectToValidate)
        {
            // Blank or whitespace-only text counts as absent and falls back to the stored charge's
            // name.
            if (objectToValidate.ItemDescription != null && !string.IsNullOrWhiteSpace(objectToValidate.ItemDescription))
            {
                additionalChargeLine.ItemDescription = objectToValidate.ItemDescription;
            }
            else
                additionalChargeLine.ItemDescription = additionalChargeLine.StoredCharge.Name;
            return true;
        }

        //********************************************************************
        // This method populates code field in DTO and validates that code field.
        //*******************************************************************
        private bool PopulateAdditionalCharge(SOPAdditionalChargeLine additionalChargeLine, OrderAdditionalChargeDTO objectToValidate)
        {
            bool isValid = true;
            // Looks up the charge by exact code; the first match is taken if the filter returns
            // several.
            SOPAdditionalCharges additionalCharge = new SOPAdditionalCharges();
            additionalCharge.Query.Filters.Add(new Filter("Code", objectToValidate.Code));
            SOPAdditionalCharge charge = additionalCharge.First;
            if (charge == null)
            {
                // The unknown code goes into the message parameters so the InvalidCode message can
                // name it.
                MessageParameters = new string[] { objectToValidate.Code }.ToList();
                AddMessage("InvalidCode", null);
                isValid = false;
            }

            if (!isValid)
                return isValid;
           
            additionalChargeLine.StoredCharge = charge;
            
            return isValid;
        }

        //***********************************************************      
        // This method is used to populate  the prices like unit cost and unit price.
        //*************************************************************
        private bool PopulatePrices(
            SOPAdditionalChargeLine additionalCharge, OrderAdditionalChargeDTO objectToValidate)
        {
            //Populate the prices of the additional charge.
            if (objectToValidate.UnitPrice.HasValue)
                additionalCharge.ChargeValue = objectToValidate.UnitPrice.Value;

            //Populate the cost of the additional charge.
            if (objectToValidate.UnitCost.HasValue)
            {
                // A cost of zero or less is ignored, leaving the cost the line already has.
                if (objectToValidate.UnitCost.Value > 0)
                    additionalCharge.CostPrice = objectToValidate.UnitCost.Value;
            }
            // Always succeeds; it exists so ValidateLine can treat every step the same way.
            return true;
        }
    }
}
