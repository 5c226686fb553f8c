/*
 * Checks trader-based DTOs by reading the account status field of their Sage trading account. When
 * that status is 1, a HiddenAccount message is added.
 */
using System;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.Finance.Server.Validation
{
	/// <summary>
	/// A validator that checks that the trading account is not hidden.
	/// </summary>
	/// <typeparam name="T">Type of DTO to validate</typeparam>
	public class AccountStatusValidator<T> : DTOValidatorBase<T> where T : ExtendedMainBusinessDTO
	{
		private ISageVersionProvider _sageVersionProvider;

		public AccountStatusValidator(ISageVersionProvider sageVersionProvider)
		{
			_sageVersionProvider = sageVersionProvider ?? throw new ArgumentNullException("sageVersionProvider");
		}

		protected override bool InternalValidate(T objectToValidate)
		{
			var result = false;
			// The DTO's SageObject must be a Trader; any other object makes this cast throw
			// InvalidCastException.
			var sageObject = (Sage.Accounting.TradeLedger.Trader)objectToValidate.SageObject;
			// The status field is read only when the reported Sage version is above 19. On lower
			// versions no message is ever added.
			if (_sageVersionProvider.SageVersion > 19)
			{
				// Hidden account.
				if (Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(sageObject.TradingAccount.Fields["SYSAccountStatusDbKey"].Value) == 1)
				{
					AddMessage("HiddenAccount", (string)null);
					return false;
				}
			}
			return result;
		}
	}
}
