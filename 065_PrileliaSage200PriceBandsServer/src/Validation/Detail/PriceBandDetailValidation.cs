using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Enums;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.API.Common.Validation;
using Sage.Accounting;
using Sage.Accounting.PriceBook;
using Sage.ObjectStore;

// We want to explicity compare to see if a decimal is zero. This suppression makes it a bit easier to read
// and avoids needing moouseover windows
#pragma warning disable S3897
namespace Prilelia.Sage200.PriceBands.Server.Validation.Detail
{
    public class PriceBandDetailPriceValidator : Sage200.Server.Validation.DTOWarningValidator<PriceBandsDetailDTO>
    {
        public PriceBandDetailPriceValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
        {
        }

        protected override bool InternalValidate(PriceBandsDetailDTO pbDetailDTO)
        {
            PriceBandsDTO priceBandsDTO = pbDetailDTO.PriceBandsDTO;

            // If we don't specify any price, we can't have a blank one: set it to the default
            if (!pbDetailDTO.Price.HasValue && !pbDetailDTO.UseStandardPrice.HasValue)
            {
                // With neither a price nor the flag supplied, the line falls back to the standard
                // price, so the zero-price default below is skipped.
                pbDetailDTO.UseStandardPrice = true;
            }

            // If the price is null and we are not using the standard price, set it to zero
            if (!pbDetailDTO.Price.HasValue && (!pbDetailDTO.UseStandardPrice.HasValue || !pbDetailDTO.UseStandardPrice.Value))
            {
                // Reached only when UseStandardPrice is explicitly false, because the step above
                // has already set it when both were missing.
                pbDetailDTO.Price = 0.0M;
            }

            // Make sure the price is not negative
            if (pbDetailDTO.Price.HasValue && pbDetailDTO.Price.Value < 0.0M)
            {
                // A negative price is a hard error that cannot be ignored, unlike the zero-price
                // warning below, so it returns before that warning is offered.
                AddMessage("PriceBandStockItemPriceValidator.LessThanZeroPrice", new string[]{priceBandsDTO.Name, pbDetailDTO.StockItemCode});
                return false;
            }

            // If the price is zero  and we are not using a standard price 
            if (pbDetailDTO.Price.HasValue && pbDetailDTO.Price.Value == 0.0M && (!pbDetailDTO.UseStandardPrice.HasValue || !pbDetailDTO.UseStandardPrice.Value) && !IgnoreWarning(pbDetailDTO, "PriceBandStockItemPriceValidator.PriceIsZero", new string[] { priceBandsDTO.Name, pbDetailDTO.StockItemCode }))
            {
                // A zero price is allowed only when the warning is ignored. A line using the
                // standard price with a zero price never raises this warning.
                return false;
            }

            return true;
        }
    }

    public class PriceBandDetailStockExistsValidator : Sage200.Server.Validation.DTOWarningValidator<PriceBandsDetailDTO>
    {
        private readonly ExistingStockItemCache _existingStockItemCache;

        public PriceBandDetailStockExistsValidator(IValidatorServiceAggregate validatorServiceAggregate, ExistingStockItemCache existingStockItemCache) : base(validatorServiceAggregate)
        {
            _existingStockItemCache = existingStockItemCache;
        }

        public bool LoadCodes { get; set; }

        protected override bool InternalValidate(PriceBandsDetailDTO pbDetailDTO)
        {
            var priceBandsDTO = pbDetailDTO.PriceBandsDTO;
            var priceBand = (Sage.Accounting.PriceBook.PriceBand)priceBandsDTO.SageObject;

            // Universal bands are checked for stock existence even when they already exist; other
            // bands are checked only while new.
            bool isGross = priceBand.PriceBandType == Sage.Accounting.PriceBook.PriceBandTypeEnum.Universal;

            // Copies the band's new state onto the line so later steps can read it without the
            // Sage object.
            pbDetailDTO.IsNew = priceBand.IsNew;

            // Print Price List update.  Certain detail does not need modification, however the Line Validation is called and
            // the StockItem is checked for existance, we do not need to load the additonal detail of all StockItems in system.
            if (!_existingStockItemCache.IsInitialised && (priceBand.IsNew || isGross))
            {
                // Add all existent StockItemCodes to cache. Enables faster search.
                _existingStockItemCache.AddToCache(priceBandsDTO.CurrentStockCodes, priceBandsDTO.PriceBandDetailList.Count);
            }

            // Ignore there is no need to load and check stock items, when updating existing Price Bands.
            if ((priceBand.IsNew || isGross) && !_existingStockItemCache.CheckExists(pbDetailDTO.StockItemCode))
            {
                AddMessage("PriceBandStockItemPriceValidator.InvalidStockItem", new string[]{priceBandsDTO.Name, pbDetailDTO.StockItemCode});
                return false;
            }
            
            return true;
        }
    }

    public class PriceBandDetailUseStandardValidator : Sage200.Server.Validation.DTOWarningValidator<PriceBandsDetailDTO>
    {
        public PriceBandDetailUseStandardValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
        {
        }

        protected override bool InternalValidate(PriceBandsDetailDTO pbDetailDTO)
        {
            var priceBand = (Sage.Accounting.PriceBook.PriceBand)pbDetailDTO.PriceBandsDTO.SageObject;

            // The standard band cannot refer to itself for its price.
            if (priceBand.ThisIsTheStandardBand && pbDetailDTO.UseStandardPrice.HasValue && pbDetailDTO.UseStandardPrice.Value)
            {
                // Returning false leaves UseStandardPrice as true, so the line is rejected
                // unchanged.
                if (!IgnoreWarning(pbDetailDTO, "PriceBandDetailUseStandardValidator.StandardPriceOnStandard", new string[]{pbDetailDTO.StockItemCode}))
                {
                    return false;
                }

                // Once the warning is ignored, the flag is cleared rather than saved as true. A
                // later validator in the group therefore sees null here and does not raise the
                // standard-with-price warning.
                pbDetailDTO.UseStandardPrice = null;
            }

            return true;
        }
    }

    public class PriceBandDetailUseStdWithPriceValidator : Sage200.Server.Validation.DTOWarningValidator<PriceBandsDetailDTO>
    {
        public PriceBandDetailUseStdWithPriceValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
        {
        }

        protected override bool InternalValidate(PriceBandsDetailDTO pbDetailDTO)
        {
            var priceBandsDTO = pbDetailDTO.PriceBandsDTO;
            var priceBand = (Sage.Accounting.PriceBook.PriceBand)priceBandsDTO.SageObject;

            // Run this if use standard is turned on
            if (pbDetailDTO.UseStandardPrice.HasValue && pbDetailDTO.UseStandardPrice.Value)
            {
                // Show a warning if a price is set. Don't delete the price.
                if (pbDetailDTO.Price.HasValue && !IgnoreWarning(pbDetailDTO, "PriceBandDetailUseStandardValidator.StandardPriceWithPrice", new string[]{pbDetailDTO.StockItemCode}))
                {
                    return false;
                }
            }

            return true;
        }
    }

    public class PriceBandDetailValidatorGroup : S200DTOValidatorGroup, IReset
    {
        private List<IDTOValidator> _validators;
        private readonly PriceBandDetailPermissionForPriceAmendmentValidator _priceBandDetailPermissionForPriceAmendmentValidator;
        private readonly PriceBandDetailCheckDuplicate _priceBandDetailCheckDuplicate;
        private readonly PriceBandDetailStockExistsValidator _priceBandDetailStockExistsValidator;
        private readonly PriceBandDetailPriceValidator _priceBandDetailPriceValidator;
        private readonly PriceBandDetailUseStandardValidator _priceBandDetailUseStandardValidator;
        private readonly PriceBandDetailUseStdWithPriceValidator _priceBandDetailUseStdWithPriceValidator;

        public PriceBandDetailValidatorGroup(
            PriceBandDetailPermissionForPriceAmendmentValidator priceBandDetailPermissionForPriceAmendmentValidator,
            PriceBandDetailCheckDuplicate priceBandDetailCheckDuplicate,
            PriceBandDetailStockExistsValidator priceBandDetailStockExistsValidator,
            PriceBandDetailPriceValidator priceBandDetailPriceValidator,
            PriceBandDetailUseStandardValidator priceBandDetailUseStandardValidator,
            PriceBandDetailUseStdWithPriceValidator priceBandDetailUseStdWithPriceValidator,
            ValidationMode validationMode) : base(validationMode)
        {
            _priceBandDetailPermissionForPriceAmendmentValidator = priceBandDetailPermissionForPriceAmendmentValidator ?? throw new ArgumentNullException(nameof(priceBandDetailPermissionForPriceAmendmentValidator));
            _priceBandDetailCheckDuplicate = priceBandDetailCheckDuplicate ?? throw new ArgumentNullException(nameof(priceBandDetailCheckDuplicate));
            _priceBandDetailStockExistsValidator = priceBandDetailStockExistsValidator ?? throw new ArgumentNullException(nameof(priceBandDetailStockExistsValidator));
            _priceBandDetailPriceValidator = priceBandDetailPriceValidator ?? throw new ArgumentNullException(nameof(priceBandDetailPriceValidator));
            _priceBandDetailUseStandardValidator = priceBandDetailUseStandardValidator ?? throw new ArgumentNullException(nameof(priceBandDetailUseStandardValidator));
            _priceBandDetailUseStdWithPriceValidator = priceBandDetailUseStdWithPriceValidator ?? throw new ArgumentNullException(nameof(priceBandDetailUseStdWithPriceValidator));
        }

        protected override List<IDTOValidator> Validators
        {
            get
            {
                // The list is built lazily, once per group instance, and reused on later calls.
                if (_validators == null)
                {
                    // The order matters. Permission and duplicate checks run first, and the price
                    // validator fills in missing price and flag values before the two use-standard
                    // validators read them.
                    _validators = new List<IDTOValidator>();
                    _validators.Add(_priceBandDetailPermissionForPriceAmendmentValidator);
                    _validators.Add(_priceBandDetailCheckDuplicate);
                    _validators.Add(_priceBandDetailStockExistsValidator);
                    _validators.Add(_priceBandDetailPriceValidator);
                    _validators.Add(_priceBandDetailUseStandardValidator);
                    _validators.Add(_priceBandDetailUseStdWithPriceValidator);
                }

                return _validators;
            }
        }

        // Factory Method which the autofac config can use to create the correct service
        public delegate PriceBandDetailValidatorGroup Factory(ValidationMode validationMode);

        /// <summary>
        /// Nothing to reset: the group holds no per-run state beyond its validators.
        /// </summary>
        public void Reset()
        {
        }
    }
}
