/*
 * Wraps one injected validator, in this namespace the duplicate-account check, as a validator
 * group. The constructor rejects null. Validators builds a new one-element list on each read.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server.Validation;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Sage200.Finance.Server.Validation.Trader
{
	public class DuplicateValidatorGroup : S200DTOValidatorGroup
	{
		private IDTOValidator _duplicateAccountValidator;

		public DuplicateValidatorGroup(
			IDTOValidator duplicateAccountValidator
			)
		{
			_duplicateAccountValidator = duplicateAccountValidator ?? throw new ArgumentNullException(nameof(duplicateAccountValidator));
		}

		protected override List<IDTOValidator> Validators => new[] {
			_duplicateAccountValidator
		}.ToList();
	}
}
