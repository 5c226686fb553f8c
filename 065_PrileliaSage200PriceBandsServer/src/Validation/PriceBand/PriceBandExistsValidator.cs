using System;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.PriceBook;

namespace Prilelia.Sage200.PriceBands.Server.Validation.PriceBand
{
    /// <summary>
    /// Validates if a price band already exists
    /// </summary>
    public class PriceBandExistsValidator : DTOWarningValidator<PriceBandsDTO>
    {
        private readonly IPriceBandsSDAO _priceBandsSDAO;

        /// <summary>
        /// Save operation is terminated if this returns true
        /// </summary>
        public override bool IsCritical => true;

        public PriceBandExistsValidator(IValidatorServiceAggregate validatorServiceAggregate,
            IPriceBandsSDAO priceBandsSDAO)
            : base(validatorServiceAggregate)
        {
            _priceBandsSDAO = priceBandsSDAO ?? throw new ArgumentNullException(nameof(priceBandsSDAO));
        }

        /// <summary>
        /// Critical: resolves the band by name, sets IsNew, checks add/amend permission, and
        /// attaches the Sage object every later validator casts and uses.
        /// </summary>
        protected override bool InternalValidate(PriceBandsDTO priceBandsDTO)
        {
            if (string.IsNullOrWhiteSpace(priceBandsDTO.Name))
            {
                AddMessage("PriceBandValidator.NameRequired");
                return false;
            }
            
            // Obtaining Price Band from the database
            var sagePriceBand = _priceBandsSDAO.GetSagePriceBands(priceBandsDTO.Name);

            // Marks the DTO as not new if it exists in the database, and as new otherwise
            priceBandsDTO.IsNew = sagePriceBand == null;

            // IsNew may arrive true from the caller. It is cleared above when the name already
            // exists, so amend permission applies to existing bands.
            if (priceBandsDTO.IsNew && !ModuleAccessCheck.CanAdd())
            {
                AddMessage("NoPermissionToCreate");
                return false;
            }
            if (!priceBandsDTO.IsNew && !ModuleAccessCheck.CanAmend())
            {
                AddMessage("NoPermissionToAmend");
                return false;
            }

            // Sets an empty Price Band on the DTO if there are edit permissions for a possibly NEW price band
            if (ModuleAccessCheck.CanAdd())
            {
                if (sagePriceBand == null)
                    // If the Price Band doesn't exist, the name and isNew flag needs to be set
                {
                    priceBandsDTO.IsNew = true;
                    sagePriceBand = new Sage.Accounting.PriceBook.PriceBand {Name = priceBandsDTO.Name};
                }

                if (!string.IsNullOrWhiteSpace(priceBandsDTO.Description))
                {
                    // The standard band's description may be re-sent unchanged but not altered.
                    if ((priceBandsDTO.Description??"") != (sagePriceBand.Description??"") && sagePriceBand.ThisIsTheStandardBand)
                    {
                        AddMessage("CannotAmendStandardPrice");
                        return false;
                    }
                    if (priceBandsDTO.Name != "Standard")
                    {
                        sagePriceBand.Description =
                            priceBandsDTO
                                .Description; // Description is only set if a non-empty value has been provided.
                    }
                }
                else
                {
                    // A blank description is filled from the stored band so the DTO reflects what
                    // will be saved.
                    priceBandsDTO.Description = sagePriceBand.Description;
                }
            }
            
            priceBandsDTO.SageObject = sagePriceBand;
            return true;
        }
    }
}
