/*
 * Base for line validators that each handle a single line type. Lines of other types are skipped
 * and counted as valid, and so are deleted or ignored lines. For a matching line, any spare fields
 * the DTO supplies are copied onto the Sage line before the derived ValidateLine decides validity.
 * Because the copy happens first, the spares stay on the Sage object even when ValidateLine fails.
 */
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.SOP;
using OrderDetailBaseDTO = Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.OrderDetailBaseDTO;


namespace Prilelia.Sage200.SalesOrder.Server.Validation.Detail
{
    public abstract class LineBaseValidator<T> : DTOValidatorBase<T> where T : OrderDetailBaseDTO
    {
        /// <summary>
        /// Compared against the DTO's LineType, so each derived validator acts only on its own kind
        /// of line.
        /// </summary>
        protected abstract LineType ValidatorFor { get; }
        protected abstract bool ValidateLine(T objectToValidate);
        
        protected override bool InternalValidate(T objectToValidate)
        {
            // Returning true here lets several line validators run over the same lines without
            // rejecting the types they don't handle.
            if (objectToValidate.LineType != ValidatorFor)
            {
                return true;
            }

            if (objectToValidate.IsDeleted || objectToValidate.IsIgnored)
                return true;
           
            PopulateSpares(objectToValidate, objectToValidate.SageObject);
            return ValidateLine(objectToValidate);
        }

        /// <summary>
        /// Writes only the values the DTO supplies. A null date, bit or number, or a null text,
        /// leaves the Sage line's current value in place, so sending null can't clear a field. An
        /// empty string is not null and is written.
        /// </summary>
        private void PopulateSpares(T objectToValidate, SOPOrderReturnLine standardLine)
        {
            if (objectToValidate.SpareDate1.HasValue)
                standardLine.SpareDate1 = objectToValidate.SpareDate1.Value;
            if (objectToValidate.SpareDate2.HasValue)
                standardLine.SpareDate2 = objectToValidate.SpareDate2.Value;
            if (objectToValidate.SpareDate3.HasValue)
                standardLine.SpareDate3 = objectToValidate.SpareDate3.Value;

            if (objectToValidate.SpareText1 != null)
                standardLine.SpareText1 = objectToValidate.SpareText1;
            if (objectToValidate.SpareText2 != null)
                standardLine.SpareText2 = objectToValidate.SpareText2;
            if (objectToValidate.SpareText3 != null)
                standardLine.SpareText3 = objectToValidate.SpareText3;

            if (objectToValidate.SpareBit1.HasValue)
                standardLine.SpareBit1 = objectToValidate.SpareBit1.Value;
            if (objectToValidate.SpareBit2.HasValue)
                standardLine.SpareBit2 = objectToValidate.SpareBit2.Value;
            if (objectToValidate.SpareBit3.HasValue)
                standardLine.SpareBit3 = objectToValidate.SpareBit3.Value;

            if (objectToValidate.SpareNumber1.HasValue)
                standardLine.SpareNumber1 = objectToValidate.SpareNumber1.Value;
            if (objectToValidate.SpareNumber2.HasValue)
                standardLine.SpareNumber2 = objectToValidate.SpareNumber2.Value;
            if (objectToValidate.SpareNumber3.HasValue)
                standardLine.SpareNumber3 = objectToValidate.SpareNumber3.Value;
        }
    }
}
