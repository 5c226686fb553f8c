/*
 * Groups the one ledger-allocation-details validator that subclasses supply, so the shared group
 * base class runs it through its Validators list.
 */
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Finance.Server.Validation.Allocation
{
    public abstract class LedgerAllocationDetailsValidators : S200DTOValidatorGroup
    {
        public abstract IDTOValidator LedgerAllocationDetailsValidator { get; set; }

        protected override List<IDTOValidator> Validators
        {
            // A new one-element list is built on every read, so a value assigned to the property
            // later is picked up on the next read.
            get { return new IDTOValidator[] { LedgerAllocationDetailsValidator }.ToList(); }
        }
    }
}
