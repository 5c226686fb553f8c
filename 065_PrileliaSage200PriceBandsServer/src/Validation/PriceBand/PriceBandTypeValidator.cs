using System;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.PriceBook;

namespace Prilelia.Sage200.PriceBands.Server.Validation.PriceBand
{
    /// <summary>
    /// Validates the price band type, if any
    /// </summary>
    public class PriceBandTypeValidator : DTOWarningValidator<PriceBandsDTO>
    {
        private readonly IPriceBandsSDAO _priceBandsSDAO;

        public PriceBandTypeValidator(IValidatorServiceAggregate validatorServiceAggregate,
            IPriceBandsSDAO priceBandsSDAO)
            : base(validatorServiceAggregate)
        {
            _priceBandsSDAO = priceBandsSDAO ?? throw new ArgumentNullException(nameof(priceBandsSDAO));
        }

        /// <summary>
        /// Resolves the band type. A new band defaults to Universal, and the type of an existing
        /// band cannot change.
        /// </summary>
        protected override bool InternalValidate(PriceBandsDTO priceBandDTO)
        {
            var sagePriceBand = (Sage.Accounting.PriceBook.PriceBand) priceBandDTO.SageObject;

            PriceBandTypeEnum bandType;

            // Limited or Unlimited price band?
            if (!string.IsNullOrWhiteSpace(priceBandDTO.PriceBandType))
            {
                int iPriceBandType = 0;
                // A type name that the data access object cannot resolve is rejected. On success,
                // the returned integer is cast to PriceBandTypeEnum.
                if (!_priceBandsSDAO.GetPriceBandType(priceBandDTO.PriceBandType, ref iPriceBandType))
                {
                    this.AddMessage("PriceBandExistsValidator.InvalidPriceBandType", new[] { priceBandDTO.Name,
                        priceBandDTO.PriceBandType });
                    return false;
                }

                bandType = (PriceBandTypeEnum) iPriceBandType;
            }
            else
            {
                // Validation for a non-new price band will set this to the correct value from the Sage database.
                if (!priceBandDTO.IsNew)
                {
                    // Any stored type other than Limited is reported as Universal on the DTO.
                    priceBandDTO.PriceBandType = sagePriceBand.PriceBandType == PriceBandTypeEnum.Limited
                        ? PriceBandTypeEnum.Limited.ToString()
                        : PriceBandTypeEnum.Universal.ToString();
                    bandType = sagePriceBand.PriceBandType;
                }
                else
                {
                    // New price band with no value passed: it will be considered as "Universal" by default.
                    bandType = PriceBandTypeEnum.Universal;
                }
         
            }

            // We can't expect for the caller to re-pass the price band type if is not new
            if (!priceBandDTO.IsNew)
            {
                // Validation for price band type happens here since IsNew may have been set to true by the previous validator (and not saved yet)
                if (sagePriceBand.PriceBandType != bandType)
                {
                    //If the price band type is changed, return validation error
                    this.AddMessage("PriceBandExistsValidator.CannotChangePriceBandType", new[] { priceBandDTO.Name,
                        priceBandDTO.PriceBandType });
                    return false;
                }
            }
            else
            {
                sagePriceBand.PriceBandType =
                    bandType; // Sets it on the entity only. The value will be saved when other validations are done.
            }
      
            return true;
        }
    }
}
