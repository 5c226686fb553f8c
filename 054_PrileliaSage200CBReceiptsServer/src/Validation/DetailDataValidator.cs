/*
 * Rejects tax details on lines whose receipt header is marked non-VATable. A non-blank tax code, a
 * non-zero tax amount or any short tax code adds CannotUseTaxDetailsInNonVatable, while a zero
 * TaxAmount passes. No check runs when IsNonVatable is false or null.
 */
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
    public class DetailDataValidator : DTOValidatorBase<CBReceiptDetailDTO>
    {
        protected override bool InternalValidate(CBReceiptDetailDTO objectToValidate)
        {
            bool isValid = true;

            if (objectToValidate.CBCommonDTO.IsNonVatable == true)
            {
                if (!string.IsNullOrWhiteSpace(objectToValidate.TaxCode) || (objectToValidate.TaxAmount != null && objectToValidate.TaxAmount.Value != 0) || objectToValidate.TaxCodeShort != null)
                {
                    AddMessage("CannotUseTaxDetailsInNonVatable", source: null);
                    isValid = false;
                }
            }

            objectToValidate.IsValid = true;
            return isValid;
        }
    }
}
