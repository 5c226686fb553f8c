/*
 * Applies the DTO's currency code to the trader's trading account. When the account's currency
 * cannot be edited, a code that differs from the current ISO code fails with CannotEditCurrency.
 * Otherwise the trimmed code is looked up through ICurrencySDAO and assigned, failing with
 * InvalidCurrency when no currency is found. An empty code passes without change.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Finance.Server.Validation.Trader
{					 
	public class CurrencyValidator : DTOValidatorBase<TraderDTO>
	{
		private readonly ICurrencySDAO _currencySDAO;
 
	
		public CurrencyValidator(
			ICurrencySDAO currencySDAO)
		{
			_currencySDAO = currencySDAO ?? throw new System.ArgumentNullException(nameof(currencySDAO));
			
		}	
		
		protected override bool InternalValidate(TraderDTO traderDto)
		{
			var trader = traderDto.SageObject as Sage.Accounting.TradeLedger.Trader;

			if(!string.IsNullOrEmpty(traderDto.Currency))
			{
				if (!trader.TradingAccount.IsCurrencyEditable())
				{
					// The code is compared untrimmed, so "GBP " against a current "GBP" counts as
					// a change and fails.
					if ((trader.TradingAccount.Currency.CurrencyISOCode.Code ?? "") != (traderDto.Currency ?? ""))
					{
						AddMessage("CompanyValidator.CannotEditCurrency", traderDto.Currency);
						return false;
					}
				}
				else
				{
					var currency = FindFinancialCurrency(traderDto.Currency.Trim());
					if (currency == null)
					{
						AddMessage("CompanyValidator.InvalidCurrency", traderDto.Currency);
						return false;
					}

					trader.TradingAccount.Currency = currency;
				}
			}

			return true;
		}

		private Sage.Accounting.SystemManager.FinancialCurrency FindFinancialCurrency(string code)
		{
			// A null result means no currency exists for the code, and the caller treats that as
			// invalid.
			return _currencySDAO.GetFinancialCurrency(code);
		} 
	}
}
