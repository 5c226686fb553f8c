using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Supplier.Server.Validation
{
	/// <summary>
	/// This validator adds no rules of its own, so every check comes from DTOValidatorBase.
	/// </summary>
	public class SupplierChangeValidator : DTOValidatorBase<SupplierDTO>
	{
		public SupplierChangeValidator()
		{

		}
	}
}
