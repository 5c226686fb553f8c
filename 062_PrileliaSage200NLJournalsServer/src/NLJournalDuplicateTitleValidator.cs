/*
 * Flags a journal whose narrative equals that of another journal in the same parent list with a
 * smaller OurID, so only the later duplicates fail.
 */
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.NLJournals.Server
{
    public class NLJournalDuplicateTitleValidator : DTOValidatorBase<NLJournalDTO>
    {
        protected override bool InternalValidate(NLJournalDTO nlj)
        {
            // Null narratives count as empty, so two untitled journals also clash.
            if (nlj.Parent.NLJournalList.Any(x =>
                (x.Narrative ?? "") == (nlj.Narrative ?? "") && x.OurID < nlj.OurID))
            {
                AddMessage(nlj, "DuplicateJournalNarrative", nlj.Narrative,
                    x => x.Narrative);
                return false;
            }
            return true;
        }
    }
}
