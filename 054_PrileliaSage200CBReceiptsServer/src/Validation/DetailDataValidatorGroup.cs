/*
 * Wraps DetailDataValidator as the only member of a validator group and lets detail lines marked
 * as ignored pass as valid. The validator list is created on first access and reused after that.
 * Lines that are not ignored go on to the base group's InternalValidate.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
	public class DetailDataValidatorGroup : DTOValidatorGroup
	{
		private readonly DetailDataValidator _DetailDataValidator;
		private List<IDTOValidator> _validators;

		public DetailDataValidatorGroup(DetailDataValidator detailDataValidator)
		{
			_DetailDataValidator = detailDataValidator;
		}


		protected override List<IDTOValidator> Validators
		{
			get { return _validators ?? (_validators = new List<IDTOValidator>(new[] { _DetailDataValidator })); }
		}

		protected override bool InternalValidate(BusinessDTO objectToValidate)
		{
			//not to validate Ignored records
			if (((CompanyBusinessDTO)(ExtendedMainBusinessDTO)objectToValidate).IsIgnored)
				return true;

			return base.InternalValidate(objectToValidate);
		}

	}
}
