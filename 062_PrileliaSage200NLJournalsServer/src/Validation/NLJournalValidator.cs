/*
 * Prepares the Sage batch entry for a journal after checking that the user may add nominal
 * records. It creates a new PendingNominalBatchEntry or reuses the hold journal found by
 * NLJournalExistValidator. It then copies reference, narrative and date onto it, the date only
 * once TransactionDatesValidator's date rules pass.
 */
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Enums;
using Prilelia.Sage200.Finance.Server.Validation;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.NominalLedger;

namespace Prilelia.Sage200.NLJournals.Server.Validation
{
    public class NLJournalValidator : TransactionDatesValidator<NLJournalDTO>
    {
        public NLJournalValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
        {
            ModuleType = ModuleTypeEnum.Nominal;
        }

        protected override bool InternalValidate(NLJournalDTO objectToValidate)
        {
            MessageParameters = new string[] {objectToValidate.Reference}.ToList();
            //Nom Ledger
            if (!ModuleAccessCheck.CanAdd())
            {
                // Lack of add rights throws instead of returning false.
                throw new Sage200AccessException("You cannot create nominal journals.");
            }

            PendingNominalBatchEntry jnl;
            if (!objectToValidate.HoldJournalExist)
            {
                jnl = PendingNominalBatchEntryFactory.Factory.CreateNew();
                objectToValidate.SageObject = jnl;
            }
            else
            {
                jnl = (PendingNominalBatchEntry) objectToValidate.SageObject;
                // Existing lines are cleared so an overwritten hold journal keeps none of its old
                // items.
                jnl.PendingNominalBatchItems.Clear();
            }
            // A reference is applied only in Transaction mode and once the JournalNumberEntered
            // warning is accepted; the batch number is trimmed, the instrument number is not.
            if (!string.IsNullOrEmpty(objectToValidate.Reference) && ValidationMode == ValidationMode.Transaction)
            {
                if (!IgnoreWarning(
                    objectToValidate,
                    "JournalNumberEntered",
                    new string[]
                    {
                        objectToValidate.Reference
                    },
                    source: null))
                {
                    return false;
                }

                jnl.BatchReferenceNo = objectToValidate.Reference.Trim();
                jnl.JournalInstrument.InstrumentNo = objectToValidate.Reference;
            }

            jnl.BatchTitle = objectToValidate.Narrative;

            // BatchDate is set only after the date checks pass, taking just the date part of
            // JournalDate.
            if (!ValidateTransactionDates(objectToValidate))
            {
                return false;
            }
            
            // ReSharper disable once PossibleInvalidOperationException
            jnl.BatchDate = objectToValidate.JournalDate.Value.Date; 


            return true;
        }
    }
}
