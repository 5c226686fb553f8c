/*
 * Checks an optional trader country code against Sage country codes and assigns the match to the
 * wrapped Sage trader; a blank code leaves the trader's existing setting.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;
using System;

namespace Prilelia.Sage200.Finance.Server.Validation.Trader
{
	public class CountryValidator : Prilelia.Sage200.Server.Validation.DTOValidatorBase<TraderDTO>
	{
		protected override bool InternalValidate(TraderDTO traderDTO)
		{
			// if no country code is provided, simply allowing 
			// Sage 200 to use the default setting 
			// by returning true here.
			if (!String.IsNullOrEmpty(traderDTO.CountryCode))
			{
				var tradeObj = (Sage.Accounting.TradeLedger.Trader)traderDTO.SageObject;

				// The lookup uses the trimmed code, while the error message shows the code as
				// supplied.
				if (!FindCountryCode(tradeObj, traderDTO.CountryCode.TrimEnd()))
				{
					AddMessage("InvalidCountryCode", traderDTO.CountryCode);
					return false;
				}
			}
			return true;
		}

		private bool FindCountryCode(Sage.Accounting.TradeLedger.Trader trader, string countryCode)
		{
			var codes = CountryCodesFactory.Factory.CreateNew();
			codes.Query.Filters.Add(new Filter("Code", countryCode));

			var firstCountry = codes.First;
			if (firstCountry == null)
				return false;

			// The code is assigned only when it differs, with null codes compared as empty.
			if ((trader.CountryCode.Code ?? "") != (firstCountry.Code ?? ""))
			{
				trader.CountryCode = firstCountry;
			}

			return true;
		}
	}
}
