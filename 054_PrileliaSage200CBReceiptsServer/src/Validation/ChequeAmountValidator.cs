using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
    /// <summary>
    /// A receipt or payment takes a positive cheque amount: a blank or zero one is worked out from
    /// its lines, and a negative one is refused.
    /// </summary>
    public class ChequeAmountValidator : DTOValidatorBase<CBCommonDTO>
    {
        protected override bool InternalValidate(CBCommonDTO objectToValidate)
        {
            if (objectToValidate.ChequeAmount < 0)
            {
                AddMessage("NegativeChequeAmount", objectToValidate.ChequeAmount.Value.ToString());
                return false;
            }

            return true;
        }
    }
}
