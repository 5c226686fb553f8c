/*
 * Checks the currency of the Sage band held in SageObject and applies it. An existing band cannot
 * change currency: a blank value keeps the stored one, and a different code fails. A new band
 * takes the core currency when blank, or the currency the lookup returns for its code, and an
 * unknown code fails. SageObject must already be set, which the group's first validator does.
 */
using System;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.PriceBook;
using Sage.Accounting.SystemManager;

namespace Prilelia.Sage200.PriceBands.Server.Validation.PriceBand
{
    /// <summary>
    /// Validates currency code and returns appropriate error message if Currency code does not exist
    /// </summary>
    public class PriceBandCurrencyValidator : DTOWarningValidator<PriceBandsDTO>
    {
        private readonly ICurrencySDAO _currencySDAO;

        public PriceBandCurrencyValidator(IValidatorServiceAggregate validatorServiceAggregate, ICurrencySDAO currencySDAO)
            : base(validatorServiceAggregate)
        {
            _currencySDAO = currencySDAO ?? throw new ArgumentNullException(nameof(currencySDAO));
        }

        protected override bool InternalValidate(PriceBandsDTO priceBandDTO)
        {

            var sagePriceBand = (Sage.Accounting.PriceBook.PriceBand)priceBandDTO.SageObject;
            if (!sagePriceBand.IsNew)
            {
                // The comparison is exact, so "gbp" against a stored "GBP" fails as a change.
                if (!string.IsNullOrWhiteSpace(priceBandDTO.Currency) &&
                    priceBandDTO.Currency != sagePriceBand.Currency.CurrencyISOCode.Code)
                {
                    this.AddMessage("PriceBandValidator.CannotChangeCurrency");
                    return false;
                }

                return true;
            }

            FinancialCurrency currency = null;
            if (string.IsNullOrWhiteSpace(priceBandDTO.Currency))
            {
                currency = FinancialCurrency.CoreCurrency;
                // The resolved code is written back, so later steps see a concrete currency
                // instead of a blank.
                priceBandDTO.Currency = currency.CurrencyISOCode.Code;
            }
            else
            {
                currency = _currencySDAO.GetFinancialCurrency(priceBandDTO.Currency);
                if (currency == null)
                {
                    this.AddMessage("PriceBandValidator.InvalidCurrency", new[] { priceBandDTO.Name, priceBandDTO.Currency });
                    return false;
                }
            }

            // Only reached after a currency was resolved, so the band never receives null here.
            sagePriceBand.Currency = currency;
            return true;
        }
    }
}
