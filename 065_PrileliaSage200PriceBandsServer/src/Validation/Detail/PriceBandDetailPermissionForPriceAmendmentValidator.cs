/*
 * Accepts every price band detail line with no message, because InternalValidate returns true. The
 * class lists IReset but declares no Reset, so the inherited Reset serves that role.
 */
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.PriceBook;

namespace Prilelia.Sage200.PriceBands.Server.Validation.Detail
{
    public class PriceBandDetailPermissionForPriceAmendmentValidator : DTOWarningValidator<PriceBandsDetailDTO>, IReset
    {
        public PriceBandDetailPermissionForPriceAmendmentValidator(IValidatorServiceAggregate validatorServiceAggregate)
            : base(validatorServiceAggregate)
        {
        }

        protected override bool InternalValidate(PriceBandsDetailDTO objectToValidate)
        {
            return true;
        }
    }
}
