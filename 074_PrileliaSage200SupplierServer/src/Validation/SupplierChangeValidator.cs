using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Supplier.Server.Validation
{
	/// <summary>
	/// Runs last: marks the supplier dirty when the Sage account or its address, credit details,
	/// contacts or bank were changed by the validators before it, so only changed accounts are
	/// saved. It never fails.
	/// </summary>
	public class SupplierChangeValidator : DTOValidatorBase<SupplierDTO>
	{
		public SupplierChangeValidator()
		{

		}

		protected override bool InternalValidate(SupplierDTO objectToValidate)
		{
			var supplier = (Sage.Accounting.PurchaseLedger.Supplier)objectToValidate.SageObject;
			objectToValidate.IsDirty = objectToValidate.IsDirty || supplier.IsNew || supplier.IsDirty || supplier.MainAddress.IsDirty ||
			                           supplier.CreditInfo.IsDirty || supplier.TraderContacts.IsDirty || supplier.PrimaryBank.IsDirty;
			return true;
		}
	}
}
