/*
 * Checks a detail's formula and scrap percentage, running both checks so both messages can be
 * reported. It then stamps a fixed far-future expiry date on the detail whatever the outcome.
 */
using Prilelia.DTO.Base;
using Prilelia.IxleVo.Common;
using Prilelia.IxleVo.Common.Types;
using Prilelia.IxleVo.Finance.Types.BOM;
using System;

namespace Prilelia.IxleVo.BOM.Validation.Details
{
    public class FormulaValidator : SEDTOValidatorNew<BOMDetailDTO>
    {
        protected override bool InternalValidate(BOMDetailDTO objectToValidate)
        {
            bool result = true;

            if (!ValidateFormula(objectToValidate))
            {
                result = false;
            }

            if (!ValidateScrapPercentage(objectToValidate))
            {
                result = false;
            }

            objectToValidate.ExpiryDate = new DateTime(2099, 12, 31);
            return result;
        }

        private bool ValidateFormula(BOMDetailDTO detail)
        {
            // Blank or whitespace formulas pass without a message.
            if (string.IsNullOrWhiteSpace(detail.ComponentFormula))
            {
                return true;
            }

            int formula;
            // The formula must be a whole number from 0 to 100 inclusive: "50" passes, "12.5"
            // fails parsing and "101" fails the range check.
            if (!int.TryParse(detail.ComponentFormula, out formula))
            {
                AddMessage("InvalidFormula", detail.ComponentFormula);
                return false;
            }

            if (formula < 0 || formula > 100)
            {
                AddMessage("InvalidFormula", detail.ComponentFormula);
                return false;
            }

            return true;
        }

        private bool ValidateScrapPercentage(BOMDetailDTO detail)
        {
            // A null scrap percentage passes; a supplied value is accepted from 0 to 100
            // inclusive.
            if (detail.ScrapPercentage.HasValue)
            {
                if (detail.ScrapPercentage.Value < 0 || detail.ScrapPercentage.Value > 100)
                {
                    AddMessage("InvalidScrapPercentage", detail.ScrapPercentage.Value.ToString());
                    return false;
                }
            }

            return true;
        }
    }
}
