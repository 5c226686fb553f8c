/*
 * Supplies the three validator groups a trader validator group needs for suppliers: required,
 * not-on-hold and final. They are passed in through the constructor and returned by the overriding
 * properties.
 */
using System;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Validation.Trader;

namespace Prilelia.Sage200.Supplier.Server.Validation
{
	/// <summary>
	/// A group of validators for Suppliers.
	/// </summary>
	public class SupplierValidatorGroup : TraderValidatorGroup
	{
		private readonly DTOValidatorGroup _requiredValidatorGroup;
		private readonly DTOValidatorGroup _traderNotOnHoldGroup;
		private readonly DTOValidatorGroup _traderFinalValidatorGroup;

		/// <summary>
		/// With this constructor all three groups stay null, so the properties return null.
		/// </summary>
		public SupplierValidatorGroup() { }

		public SupplierValidatorGroup(DTOValidatorGroup requiredValidatorGroup,
			DTOValidatorGroup traderNotOnHoldGroup,
			DTOValidatorGroup traderFinalValidatorGroup)
		{
			// When this constructor is used each group is required, and null throws.
			_requiredValidatorGroup = requiredValidatorGroup ?? throw new ArgumentNullException(nameof(requiredValidatorGroup));
			_traderNotOnHoldGroup = traderNotOnHoldGroup ?? throw new ArgumentNullException(nameof(traderNotOnHoldGroup));
			_traderFinalValidatorGroup = traderFinalValidatorGroup ?? throw new ArgumentNullException(nameof(traderFinalValidatorGroup));
		}

		public override IDTOValidator RequiredValidatorGroup => _requiredValidatorGroup;

		public override IDTOValidator TraderNotOnHoldGroup => _traderNotOnHoldGroup;

		public override IDTOValidator TraderFinalValidatorGroup => _traderFinalValidatorGroup;
	}
}
