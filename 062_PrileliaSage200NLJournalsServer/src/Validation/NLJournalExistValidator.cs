/*
 * Warns when a pending nominal batch entry already has the journal's narrative as its title, while
 * a missing narrative fails outright. A match sets HoldJournalExist and stores the entry as
 * SageObject, which NLJournalValidator then reuses instead of creating a new batch entry. Unless
 * OverwriteJournal is set, the match must be accepted as a warning or validation fails.
 */
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.NominalLedger;

namespace Prilelia.Sage200.NLJournals.Server.Validation
{
    public class NLJournalExistValidator : DTOWarningValidator<NLJournalDTO>
    {
        public NLJournalExistValidator(IValidatorServiceAggregate validatorServiceAggregate)
            : base(validatorServiceAggregate)
        {
        }

        protected override bool InternalValidate(NLJournalDTO objectToValidate)
        {
            if (string.IsNullOrEmpty(objectToValidate.Narrative))
            {
                AddMessage("JournalTitleNotEntered", x => x.Narrative);
                return false;
            }
            PendingNominalBatchEntry holdJournal = HoldJournalExist(objectToValidate.Narrative);
            objectToValidate.HoldJournalExist = holdJournal != null;
            if (holdJournal != null)
            {
                objectToValidate.SageObject = holdJournal;
            }

            if (objectToValidate.HoldJournalExist && !objectToValidate.OverwriteJournal)
            {
                if (!IgnoreWarning(objectToValidate, "HoldJournalExist", 
                    new string[] { objectToValidate.Narrative },
                    x => x.Narrative))
                {
                    return false;
                }
            }

            return true;
        }

        private PendingNominalBatchEntry HoldJournalExist(string journalTitle)
        {
            // Loads every pending batch entry and returns the first whose BatchTitle equals the
            // title, with null treated as empty, or null when none match.
            return
                PendingNominalBatchEntriesFactory.Factory.CreateNew().Cast<PendingNominalBatchEntry>()
                    .FirstOrDefault(entry => (entry.BatchTitle ?? "") == (journalTitle ?? ""));
        }


    }
}
