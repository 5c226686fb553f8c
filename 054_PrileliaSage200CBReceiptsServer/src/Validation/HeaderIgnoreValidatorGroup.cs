/*
 * Runs the instrument tax check and the cheque amount check over a receipt header, listed in that
 * order, while ignored headers pass at once. The constructor requires both validators to be
 * non-null through Ensure.IsNotNull, and the list is created once on first use.
 * HeaderValidatorGroup holds this group as a member, so this IsIgnored check repeats the outer
 * one.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
	public class HeaderIgnoreValidatorGroup : S200DTOValidatorGroup
	{
		private readonly InstrumentTaxValidator _InstrumentTaxValidator;
		private readonly ChequeAmountValidator _ChequeAmountValidator;
		private List<IDTOValidator> _validators;

		public HeaderIgnoreValidatorGroup(InstrumentTaxValidator instrumentTaxValidator, ChequeAmountValidator chequeAmountValidator)
		{
			Ensure.IsNotNull("instrumentTaxValidator", instrumentTaxValidator);
			Ensure.IsNotNull("chequeAmountValidator", chequeAmountValidator);

			_InstrumentTaxValidator = instrumentTaxValidator;
			_ChequeAmountValidator = chequeAmountValidator;
		}


		protected override List<IDTOValidator> Validators
		{
			get
			{
				return _validators ??
							 (_validators = new List<IDTOValidator>() { _InstrumentTaxValidator, _ChequeAmountValidator });
			}
		}


		protected override bool InternalValidate(BusinessDTO objectToValidate)
		{
			// The direct cast requires the object to be a CBCommonDTO.
			if (((CBCommonDTO)objectToValidate).IsIgnored)
				return true;

			return base.InternalValidate((CBCommonDTO)objectToValidate);
		}
	}
}
