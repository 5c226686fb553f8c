/*
 * Provides the common entry point for order line validators: each subclass declares the line type
 * it handles and implements ValidateLine for it. InternalValidate reports lines of other types and
 * deleted or ignored lines as valid without touching them. For all other lines it copies the spare
 * fields onto the Sage line and normalises the description before handing over to ValidateLine.
 */
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Server.Validation;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Details
{
    public abstract class LineBaseValidator<T> : DTOWarningValidator<T> where T : OrderDetailBaseDTO
    {
        protected LineBaseValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate) { }

        protected abstract LineType ValidatorFor { get; }
        protected abstract bool ValidateLine(T objectToValidate);

        protected override bool InternalValidate(T objectToValidate)
        {
            LogAndDebugMessage($"Validating line {objectToValidate.LineNumber}");

            // A line of another type counts as valid for this validator, and nothing is logged
            // against it beyond the debug message or changed on it.
            if (objectToValidate.LineType != ValidatorFor)
            {
                LogAndDebugMessage($"Not running validator {WhoAmI} because it is for {ValidatorFor} and this is {objectToValidate.LineType}");
                return true;
            }

            // Deleted and ignored lines are not checked, and nothing is copied onto their Sage
            // objects.
            if (objectToValidate.IsDeleted || objectToValidate.IsIgnored)
            {
                return true;
            }

            var sopLine = (SOPOrderReturnLine)objectToValidate.SageObject;

            // Spare fields are copied before the line-specific validation runs and stay copied
            // whatever its result.
            PopulateSpares(objectToValidate, sopLine);

            if (objectToValidate.ItemDescription != null)
            {
                // The description is replaced on the DTO itself, so ValidateLine and anything
                // after it see the changed text.
                objectToValidate.ItemDescription = objectToValidate.ItemDescription.ReplaceNewLineCharacter();
            }

            return ValidateLine(objectToValidate);
        }

        private void PopulateSpares(T objectToValidate, SOPOrderReturnLine standardLine)
        {
            // Each spare value is copied only when the DTO supplies it, and null leaves the line's
            // current value. An empty text string is still copied, because only null is checked.
            if (objectToValidate.SpareDate1.HasValue)
            {
                standardLine.SpareDate1 = objectToValidate.SpareDate1.Value;
            }
            if (objectToValidate.SpareDate2.HasValue)
            {
                standardLine.SpareDate2 = objectToValidate.SpareDate2.Value;
            }
            if (objectToValidate.SpareDate3.HasValue)
            {
                standardLine.SpareDate3 = objectToValidate.SpareDate3.Value;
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
            if (objectToValidate.SpareBit1.HasValue)
            {
                standardLine.SpareBit1 = objectToValidate.SpareBit1.Value;
            }
            if (objectToValidate.SpareBit2.HasValue)
            {
                standardLine.SpareBit2 = objectToValidate.SpareBit2.Value;
            }
            if (objectToValidate.SpareBit3.HasValue)
            {
                standardLine.SpareBit3 = objectToValidate.SpareBit3.Value;
            }
            if (objectToValidate.SpareNumber1.HasValue)
            {
                standardLine.SpareNumber1 = objectToValidate.SpareNumber1.Value;
            }
            if (objectToValidate.SpareNumber2.HasValue)
            {
                standardLine.SpareNumber2 = objectToValidate.SpareNumber2.Value;
            }
            if (objectToValidate.SpareNumber3.HasValue)
            {
                standardLine.SpareNumber3 = objectToValidate.SpareNumber3.Value;
            }
        }
    }
}
