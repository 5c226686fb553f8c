/*
 * Accepts POST or HOLD as a journal type, defaults a null or empty type to POST, and fails with a
 * message on anything else.
 */
using System.Linq;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.NLJournals.Server.Validation
{
    public class NLJournalTypeValidator : DTOValidatorBase<NLJournalDTO>
    {
        protected override bool InternalValidate(NLJournalDTO objectToValidate)
        {
            // The raw type, null included, is kept as the message parameter before any defaulting.
            MessageParameters = new string[] {objectToValidate.JournalType}.ToList();
            bool isValid = true;
            switch (objectToValidate.JournalType ?? "")
            {
                case NLJournalPostingOptionsValidator.Post:
                case NLJournalPostingOptionsValidator.Hold:
                    break;
                // Null also lands here through the ?? above.
                case "":
                    objectToValidate.JournalType = NLJournalPostingOptionsValidator.Post;
                    break;
                default:
                    isValid = false;
                    AddMessage(objectToValidate, "InvalidJournalType", objectToValidate.JournalType, x => x.JournalType);
                    break;
            }
            return isValid;
        }
    }
}
