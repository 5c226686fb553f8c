/*
 * Supplier version of the shared trading validation. It passes the nominal account data source to
 * the base and returns the base result unchanged.
 */
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Validation.Trader;
using Sage.Accounting.PurchaseLedger;

namespace Prilelia.Sage200.Supplier.Server.Validation
{
	public class SupplierTradingValidator : TradingValidator
	{
		public SupplierTradingValidator(INominalAccountSDAO nominalAccountSDAO) : base(nominalAccountSDAO)
		{
		}

		protected override bool InternalValidate(TraderDTO objectToValidate)
		{
			var valid = base.InternalValidate(objectToValidate);

			// The cast throws unless SageObject is a Sage supplier.
			var supplier = (Sage.Accounting.PurchaseLedger.Supplier)objectToValidate.SageObject;

			return valid;
		}
	}
}
