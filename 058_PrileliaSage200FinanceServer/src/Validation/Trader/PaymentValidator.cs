/*
 * Applies payment settings from a TraderDTO to its Sage Trader: account type, early settlement
 * discount percent and days, payment term days and payment basis. The fields are handled
 * independently. An invalid value adds a message and sets the result false, but the remaining
 * fields are still processed, so the valid ones are still written. Text values become enum members
 * by adding a fixed prefix and parsing without regard to case. Each value is written only when it
 * differs from the current one.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Microsoft.VisualBasic.CompilerServices;
using Sage.Accounting;
using System;

namespace Prilelia.Sage200.Finance.Server.Validation.Trader
{					 
	public class PaymentValidator : DTOValidatorBase<TraderDTO>
	{

		protected override bool InternalValidate(TraderDTO objectToValidate)
		{
			return PopulatePaymentTerms(objectToValidate.SageObject as Sage.Accounting.TradeLedger.Trader, objectToValidate);
		}

		internal protected object FindAccountType(string name)
		{
            // For example, "credit" is parsed as "TradingAccountTypecredit" ignoring case. The
            // result is returned boxed, or null when nothing matches, so the caller can tell a
            // failed parse apart.
            if (Enum.TryParse<EnumTradingAccountType>("TradingAccountType" + name, true, out EnumTradingAccountType result))
            {
                return result;
            }

            return null;
		}

		internal protected object FindPaymentBasis(string name)
        {
            if (Enum.TryParse<TraderPaymentDueFromEnum>("PaymentDueFrom" + name, true, out TraderPaymentDueFromEnum result))
            {
                return result;
            }

            return null;
        } 

		private bool PopulatePaymentTerms(Sage.Accounting.TradeLedger.Trader trader, TraderDTO copyFrom)
		{
			bool result = true;

			if (!String.IsNullOrEmpty(copyFrom.AccountType))
			{
				var accountTypeValue = FindAccountType(copyFrom.AccountType);
				if (accountTypeValue == null)
				{
					AddMessage("PaymentValidator.InvalidAccountType", copyFrom.AccountType);
					result = false;
				}
				else if (((int?)trader.TradingAccount.TradingAccountType) != Conversions.ToInteger(accountTypeValue))
				{
					trader.TradingAccount.TradingAccountType = (EnumTradingAccountType)Conversions.ToInteger(accountTypeValue);
				}
			}
			
			if(copyFrom.SettlementDiscount != null)
			{
				// Accepts 0 to 99.99 inclusive; a negative value or 100 is rejected.
				if(copyFrom.SettlementDiscount < 0 || copyFrom.SettlementDiscount > 99.99)
				{
					AddMessage("PaymentValidator.InvalidSettlementDiscount");
					result = false;
				}
				else if((double)trader.EarlySettlementDiscountPercent != copyFrom.SettlementDiscount.Value)
				{
					// Stored rounded to two places with midpoints going to even, so 2.345 becomes
					// 2.34.
					trader.EarlySettlementDiscountPercent = Decimal.Round(Convert.ToDecimal(copyFrom.SettlementDiscount.Value), 2);
				}
			}
			
			if(copyFrom.SettlementDiscountDays != null)
			{
				// The 0 to 999 range guarantees the value fits the short cast below.
				if(copyFrom.SettlementDiscountDays < 0 || copyFrom.SettlementDiscountDays > 999)
				{
					AddMessage("PaymentValidator.InvalidSettlementDiscountDays");
					result = false;
				}
				else if(trader.EarlySettlementDiscountDays != copyFrom.SettlementDiscountDays.Value)
				{
					trader.EarlySettlementDiscountDays = (short)copyFrom.SettlementDiscountDays.Value;
				}
			}
			
			if(copyFrom.PaymentTerms != null)
			{
				if(trader.PaymentTermsDays != copyFrom.PaymentTerms.Value)
				{
					// The range is checked only when the value differs from the current days, so
					// an unchanged value passes without a check.
					if(copyFrom.PaymentTerms < 0 || copyFrom.PaymentTerms > 999)
					{
						AddMessage("PaymentValidator.InvalidPaymentTerms");
						result = false;
					}
					else if(trader.PaymentTermsDays != copyFrom.PaymentTerms.Value)
					{
						trader.PaymentTermsDays = (short)copyFrom.PaymentTerms.Value;
					}
				}
			}

			if(!String.IsNullOrEmpty(copyFrom.PaymentTermBasis))
			{
				// Uses the "PaymentDueFrom" prefix; an unmatched name adds InvalidPaymentBasis
				// with the given text.
				var paymentBasisValue = FindPaymentBasis(copyFrom.PaymentTermBasis);
				if (paymentBasisValue == null)
				{
					AddMessage("PaymentValidator.InvalidPaymentBasis", copyFrom.PaymentTermBasis);
					result = false;
				}
				else if (((int?)trader.PaymentTermsBasis) != Conversions.ToInteger(paymentBasisValue))
				{
					trader.PaymentTermsBasis = (TraderPaymentDueFromEnum)Conversions.ToInteger(paymentBasisValue);
				}

			}

			return result;
		}
	}
}
