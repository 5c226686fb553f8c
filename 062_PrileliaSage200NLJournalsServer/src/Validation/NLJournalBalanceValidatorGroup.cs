/*
 * Wraps the balance validator in a validator group with it as the only member.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;

namespace Prilelia.Sage200.NLJournals.Server.Validation
{
    public class NLJournalBalanceValidatorGroup : DTOValidatorGroup
    {
        private List<IDTOValidator> _validators;
        private readonly NLJournalBalanceValidator _NLJournalBalanceValidator;

        public NLJournalBalanceValidatorGroup(NLJournalBalanceValidator nlJournalBalanceValidator)
        {
            Ensure.IsNotNull(nameof(nlJournalBalanceValidator), nlJournalBalanceValidator);
            _NLJournalBalanceValidator = nlJournalBalanceValidator;
        }

        protected override List<IDTOValidator> Validators
        {
            get
            {
                // Built on the first read of Validators and kept, so later reads return the same
                // list instance.
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();
                    _validators.Add(_NLJournalBalanceValidator);
                }
                return _validators;
            }
        }
    }
}
