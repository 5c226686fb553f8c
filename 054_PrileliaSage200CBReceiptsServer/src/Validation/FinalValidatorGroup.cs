/*
 * Runs CBReceiptFinalValidator over a receipt header as a one-member group, and ignored receipts
 * pass as valid. The list is built lazily from the FinalValidator property as it stands at first
 * access. Reassigning the property after that does not change the list.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
	public class FinalValidatorGroup : S200DTOValidatorGroup
	{
		private List<IDTOValidator> _validators;

		public CBReceiptFinalValidator FinalValidator { get; set; }


		public FinalValidatorGroup(CBReceiptFinalValidator finalValidator)
		{
			FinalValidator = finalValidator;
		}


		protected override bool InternalValidate(BusinessDTO objectToValidate)
		{
			if (((CompanyBusinessDTO)(ExtendedMainBusinessDTO)objectToValidate).IsIgnored)
				return true;

			return base.InternalValidate(objectToValidate);
		}


		protected override List<IDTOValidator> Validators
		{
			get { return _validators ?? (_validators = new List<IDTOValidator>(new[] { FinalValidator })); }
		}
	}
}
