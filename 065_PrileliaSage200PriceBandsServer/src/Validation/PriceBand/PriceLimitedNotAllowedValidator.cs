/*
 * Rejects a band typed Limited when the price book settings do not allow limited price bands.
 * Other types, a null type, and Limited when it is allowed all pass.
 */
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.PriceBook;

namespace Prilelia.Sage200.PriceBands.Server.Validation.PriceBand
{
    public class PriceLimitedNotAllowedValidator : DTOWarningValidator<PriceBandsDTO>
    {
        public PriceLimitedNotAllowedValidator(IValidatorServiceAggregate validatorServiceAggregate)
            : base(validatorServiceAggregate)
        {
            
        }


        protected override bool InternalValidate(PriceBandsDTO priceBandDTO)
        {
            // The settings are fetched again on every call, so a change to them applies to the
            // next band.
            var priceBookSettings = PriceBookSettingFactory.Factory.Fetch();

            // Validation for price band limited usage
            if (((priceBandDTO.PriceBandType ?? "") == (PriceBandTypeEnum.Limited.ToString() ?? "")) && (!priceBookSettings.UseLimitedPriceBands))
            {
                // The message names the band.
                this.AddMessage("PriceLimitedNotAllowedValidator.CannotUseLimitedPriceBands", priceBandDTO.Name);
                return false;
            }

            return true;
        }
    }
}
