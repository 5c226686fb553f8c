using System;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.PriceBook;

namespace Prilelia.Sage200.PriceBands.Server.Validation.PriceBand
{
    /// <summary>
    /// Chooses how a band's starting prices are set. The selling term values 1 and 2 are compared
    /// with the integer returned by the data access object.
    /// </summary>
    public class SetStartingPriceValidator : DTOValidatorBase<PriceBandsDTO>
    {
        private const int StandardPriceSellingTerm = 1;
        private const int CopyPricesSellingTerm = 2;

        private readonly IPriceBandsSDAO _priceBandsSDAO;

        public SetStartingPriceValidator(IPriceBandsSDAO priceBandsSDAO)
        {
            if (priceBandsSDAO == null)
            {
                throw new ArgumentNullException(nameof(priceBandsSDAO));
            }

            _priceBandsSDAO = priceBandsSDAO;
        }

        /// <summary>
        /// A blank term means standard price. A Limited band must not give a term, and a copy term
        /// needs an existing source band other than this one.
        /// </summary>
        protected override bool InternalValidate(PriceBandsDTO priceBandDTO)
        {
            int iSellingTerm = 0;
            var sagePriceBand = (Sage.Accounting.PriceBook.PriceBand) priceBandDTO.SageObject;
            // Limited or Unlimited price band?
            var isLimited = false;
            {
                // Reads the entity type, which the type and dates validators have already
                // resolved.
                isLimited = sagePriceBand.PriceBandType == PriceBandTypeEnum.Limited;
            }

            if (string.IsNullOrWhiteSpace(priceBandDTO.SetStartingPrices))
            {
                // Sets the standard price if no data is set. Limited price bands always set the standard price since it's actually a requirement.
                iSellingTerm = StandardPriceSellingTerm;

                // The selling term needs to be reset on the DTO if the user didn't provide it
                // Limited price bands should not be populated with these values (which are used only for Universal price band types)
                if (!isLimited)
                    priceBandDTO.SetStartingPrices = "StandardPrice";
            }
            else
            {
                // Selling terms for price band validation
                if (isLimited)
                {
                    // Selling terms should not be provided if the price band is Limited. 
                    // Still, the DTO can still provide a price band source to copy the prices.
                    AddMessage("PriceBandValidator.CannotUseSellingTermsWithLimited", new[] { priceBandDTO.Name, 
                        priceBandDTO.SetStartingPrices });
                    return false;
                }
                
                // Validation for Universal selling terms
                if (!_priceBandsSDAO.GetSellingPriceTerm(priceBandDTO.SetStartingPrices, ref iSellingTerm))
                {
                    AddMessage("PriceBandValidator.InvalidPricesTerms", new[] {
                        priceBandDTO.Name, priceBandDTO.SetStartingPrices });
                    return false;
                }

                // If selling term is "Copy Prices", validate the Source Price Band
                if (iSellingTerm == CopyPricesSellingTerm)
                {
                    // The comparison is exact and case-sensitive, and treats null and empty names
                    // as equal.
                    if ((priceBandDTO.PricesFromPriceBand ?? "") == (priceBandDTO.Name ?? ""))
                    {
                        AddMessage("PriceBandValidator.CannotCopyPriceBandFromItself", priceBandDTO.Name);
                        return false;
                    }

                    var sourcePriceBand = _priceBandsSDAO.GetSagePriceBands(priceBandDTO.PricesFromPriceBand);

                    if (sourcePriceBand == null)
                    {
                        AddMessage("PriceBandValidator.InvalidSellingTermSourcePriceBand", new[] {
                            priceBandDTO.Name, priceBandDTO.PricesFromPriceBand });
                        return false;
                    }

                    // The source band is loaded only to prove it exists and is then released.
                    sourcePriceBand.Dispose();
                }
                else if (iSellingTerm != CopyPricesSellingTerm && !string.IsNullOrWhiteSpace(priceBandDTO.PricesFromPriceBand))
                {
                    AddMessage("PriceBandValidator.SourcePriceBandNotCopying", new[] { priceBandDTO.Name, 
                        priceBandDTO.PricesFromPriceBand });
                    return false;
                }
            }
        
            return true;
        }
    }
}
