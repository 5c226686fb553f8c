/*
 * Applies an optional active flag to the Sage band. If the flag is given for a band whose type is
 * not Limited, a warning must be ignored before the flag is applied. A null flag leaves the band
 * unchanged and raises no warning.
 */
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.PriceBook;

namespace Prilelia.Sage200.PriceBands.Server.Validation.PriceBand
{
    public class PriceBandIsActiveValidator : DTOWarningValidator<PriceBandsDTO>
    {
        public PriceBandIsActiveValidator(IValidatorServiceAggregate validatorServiceAggregate)
            : base(validatorServiceAggregate)
        {
        }

        protected override bool InternalValidate(PriceBandsDTO priceBandDTO)
        {
            // Warns if the isActive flag has been provided for a price band that is not Limited
            if (priceBandDTO.IsActive != null)
            {
                // A null type counts as not Limited, so it raises the warning too. IgnoreWarning
                // is only called when the type differs.
                if ((priceBandDTO.PriceBandType ?? "") != (PriceBandTypeEnum.Limited.ToString() ?? "")
                    &&
                    !IgnoreWarning(priceBandDTO,
                        "PriceBandIsActiveValidator.IsActiveUsedOnUniversal", new[] { priceBandDTO.Name }))
                    return false;

            }

            var sagePriceBand = (Sage.Accounting.PriceBook.PriceBand) priceBandDTO.SageObject;

            if (priceBandDTO.IsActive != null)
            {
                // Also reached for a Universal band once its warning has been ignored.
                sagePriceBand.IsActive = priceBandDTO.IsActive.Value;
            }

            return true;
        }
    }
}
