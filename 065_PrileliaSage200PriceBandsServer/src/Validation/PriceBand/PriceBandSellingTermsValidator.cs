/*
 * Abstract base that adds nothing to DTOWarningValidator beyond passing the service aggregate
 * through its constructor.
 */
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.PriceBands.Server.Validation.PriceBand
{
    public abstract class PriceBandSellingTermsValidator : DTOWarningValidator<PriceBandsDTO>
    {
        public PriceBandSellingTermsValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
        {
        }
    }
}
