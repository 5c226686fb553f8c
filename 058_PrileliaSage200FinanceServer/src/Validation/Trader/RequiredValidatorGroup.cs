/*
 * Defines a validator group whose only member is the required validator supplied by a subclass;
 * the list is rebuilt on each read of Validators, so a replaced RequiredValidator is picked up.
 */
using Prilelia.Sage200.Server.Validation;
using Prilelia.API.Common.Validation;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Sage200.Finance.Server.Validation.Trader
{
    public abstract class RequiredValidatorGroup : S200DTOValidatorGroup
    {        
        public abstract IDTOValidator RequiredValidator { get; set; }

        protected override List<IDTOValidator> Validators
        {
            get { return new[] { RequiredValidator }.ToList(); }
        }
    }
}
