/*
 * Supplier version of the shared credit terms validation. It runs the base checks and returns
 * their result.
 */
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Validation.Trader;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Sage.Accounting.PurchaseLedger;

namespace Prilelia.Sage200.Supplier.Server.Validation
{
	public class SupplierCreditTermsValidator : CreditTermsValidator
	{
		public SupplierCreditTermsValidator(ISageVersionProvider sageVersionProvider) : base(sageVersionProvider)
		{

		}

		protected override bool InternalValidate(Prilelia.Sage200.Finance.Server.Types.TraderDTO objectToValidate)
		{
			var valid = base.InternalValidate(objectToValidate);

			// The cast throws unless SageObject is a Sage supplier.
			var supplier = (Sage.Accounting.PurchaseLedger.Supplier)objectToValidate.SageObject;
			
			return valid;
		}
	}
}
