/*
 * Abstract group whose only member is the validator a subclass supplies through
 * TraderChangeValidator; Validators builds a new list on each read.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server.Validation;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Sage200.Finance.Server.Validation.Trader
{
	public abstract class FinalValidatorGroup : S200DTOValidatorGroup
	{
		protected abstract IDTOValidator TraderChangeValidator { get; set; }

		protected override List<IDTOValidator> Validators => new[] {
			TraderChangeValidator
		}.ToList();
	}
}
