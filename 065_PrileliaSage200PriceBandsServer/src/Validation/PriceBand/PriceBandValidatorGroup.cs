/*
 * Runs the eight price band validators as one group under a validation mode. Their order matters.
 * The exists check sets IsNew and SageObject, which later validators read and cast. The date and
 * type checks fill PriceBandType, which the checks for existing Limited bands, disallowed Limited
 * bands and the active flag compare. The starting price check reads the Sage band type that the
 * type check set on new bands.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base.Enums;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.PriceBands.Server.Validation.PriceBand
{
    public class PriceBandValidatorGroup : S200DTOValidatorGroup, IReset
    {
        /// <summary>
        /// Callers pass only the mode, and the validators arrive through the constructor's other
        /// parameters.
        /// </summary>
        public delegate PriceBandValidatorGroup Factory(ValidationMode validationMode);

        /// <summary>
        /// Built on first access, and the same list is returned afterwards.
        /// </summary>
        private List<IDTOValidator> _validators;
        private readonly PriceBandExistsValidator _priceBandExistsValidator;
        private readonly PriceBandCurrencyValidator _priceBandCurrencyValidator;
        private readonly PriceBandDatesValidator _priceBandDatesValidator;
        private readonly PriceBandTypeValidator _priceBandTypeValidator;
        private readonly HandleExistingLimitedValidator _handleExistingLimitedValidator;
        private readonly PriceLimitedNotAllowedValidator _priceLimitedNotAllowedValidator;
        private readonly PriceBandIsActiveValidator _priceBandIsActiveValidator;
        private readonly SetStartingPriceValidator _setStartingPriceValidator;

        public PriceBandValidatorGroup(
            PriceBandExistsValidator priceBandExistsValidator,
            PriceBandCurrencyValidator priceBandCurrencyValidator,
            PriceBandDatesValidator priceBandDatesValidator,
            PriceBandTypeValidator priceBandTypeValidator,
            HandleExistingLimitedValidator handleExistingLimitedValidator,
            PriceLimitedNotAllowedValidator priceLimitedNotAllowedValidator,
            PriceBandIsActiveValidator priceBandIsActiveValidator,
            SetStartingPriceValidator setStartingPriceValidator,
            ValidationMode validationMode
        ) : base(validationMode)
        {
            // Each validator is required, so a missing one fails at construction rather than
            // during validation.
            _priceBandExistsValidator = priceBandExistsValidator ??
                                        throw new System.ArgumentNullException(nameof(priceBandExistsValidator));

            _priceBandCurrencyValidator = priceBandCurrencyValidator ??
                                          throw new System.ArgumentNullException(nameof(priceBandCurrencyValidator));
            _priceBandDatesValidator = priceBandDatesValidator ??
                                       throw new System.ArgumentNullException(nameof(priceBandDatesValidator));
            _priceBandTypeValidator = priceBandTypeValidator ??
                                      throw new System.ArgumentNullException(nameof(priceBandTypeValidator));
            _handleExistingLimitedValidator = handleExistingLimitedValidator ?? 
                                              throw new System.ArgumentNullException(nameof(handleExistingLimitedValidator));
            _priceLimitedNotAllowedValidator = priceLimitedNotAllowedValidator ?? 
                                              throw new System.ArgumentNullException(nameof(priceLimitedNotAllowedValidator));
            _priceBandIsActiveValidator = priceBandIsActiveValidator ?? 
                                              throw new System.ArgumentNullException(nameof(priceBandIsActiveValidator));
            _setStartingPriceValidator = setStartingPriceValidator ?? 
                                              throw new System.ArgumentNullException(nameof(setStartingPriceValidator));
        }


        protected override List<IDTOValidator> Validators
        {
            get
            {
                if (_validators == null)
                {
                    // The dates check runs before the type check. For example, a new band with a
                    // start date and no type is set to "Limited" by the dates check. The type
                    // check then resolves "Limited" and sets the Sage band to Limited. The
                    // disallowed-Limited check then fails it if the settings forbid Limited bands.
                    _validators = new List<IDTOValidator>
                    {
                        _priceBandExistsValidator,
                        _priceBandCurrencyValidator,
                        _priceBandDatesValidator,
                        _priceBandTypeValidator,
                        _handleExistingLimitedValidator,
                        _priceLimitedNotAllowedValidator,
                        _priceBandIsActiveValidator, 
                        _setStartingPriceValidator
                    };
                }

                return _validators;
            }
        }

        /// <summary>
        /// Leaves the validator list and every validator as they are.
        /// </summary>
        public void Reset()
        {
        }
    }
}
