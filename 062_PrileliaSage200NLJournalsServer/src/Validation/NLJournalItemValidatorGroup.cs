/*
 * Bundles the four validators each journal goes through: the main journal validator, the duplicate
 * title check, the journal type check and the posting options check. The constructor takes the
 * concrete types, throws ArgumentNullException for any null one and stores them as IDTOValidator.
 * Validators builds the list once, on first read.
 */
using System;
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.NLJournals.Server.Validation
{
    /// <summary>
    /// Every journal must pass all of the below validators
    /// </summary>
    public  class NLJournalItemValidatorGroup : S200DTOValidatorGroup
    {
        private readonly IDTOValidator _nlJournalDuplicateTitleValidator;
        private readonly IDTOValidator _nlJournalMainValidator;
        private readonly IDTOValidator _nlJournalTypeValidator;
        private readonly IDTOValidator _nlJournalPostingOptionsValidator;

        private List<IDTOValidator> _validators;

        public NLJournalItemValidatorGroup(
            NLJournalDuplicateTitleValidator nLJournalDuplicateTitleValidator,
            NLJournalValidator nLJournalMainValidator,
            NLJournalTypeValidator nLJournalTypeValidator,
            NLJournalPostingOptionsValidator nLJournalPostingOptionsValidator)
        {
            if (nLJournalDuplicateTitleValidator == null)
            {
                throw new ArgumentNullException(nameof(nLJournalDuplicateTitleValidator));
            }

            if (nLJournalMainValidator == null)
            {
                throw new ArgumentNullException(nameof(nLJournalMainValidator));
            }

            if (nLJournalTypeValidator == null)
            {
                throw new ArgumentNullException(nameof(nLJournalTypeValidator));
            }

            if (nLJournalPostingOptionsValidator == null)
            {
                throw new ArgumentNullException(nameof(nLJournalPostingOptionsValidator));
            }

            _nlJournalDuplicateTitleValidator = nLJournalDuplicateTitleValidator;
            _nlJournalMainValidator = nLJournalMainValidator;
            _nlJournalTypeValidator = nLJournalTypeValidator;
            _nlJournalPostingOptionsValidator = nLJournalPostingOptionsValidator;
        }

        protected override List<IDTOValidator> Validators
        {
            get
            {
                if (_validators == null)
                {
                    // Order matters: the main validator assigns SageObject, a new
                    // PendingNominalBatchEntry when HoldJournalExist is false, and the posting
                    // options validator casts SageObject and sets its JournalType, ReverseDate and
                    // RecurringDates for reversing and recurring journals, so the main one must
                    // come first.
                    _validators = new List<IDTOValidator>
                    {
                        _nlJournalMainValidator,
                        _nlJournalDuplicateTitleValidator,
                        _nlJournalTypeValidator,
                        _nlJournalPostingOptionsValidator
                    };
                }

                return _validators;
            }
        }
    }
}
