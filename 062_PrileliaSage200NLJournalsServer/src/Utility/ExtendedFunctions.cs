/*
 * Turns Sage nominal ledger collections into lists of JournalBrowseDTO rows for journal browsing.
 * Both extension methods walk their collection as a PersistentObjectCollection and build one row
 * per entry in enumeration order. Each returns a new list, which is empty when the collection has
 * no entries.
 */
using System.Collections.Generic;
using Sage.Accounting.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Sage.ObjectStore;
using Sage.Common.DataAccess;
using Sage.Common.Enumerations;
using Sage.Accounting.TaxModule;
using Prilelia.DTO.Base;

namespace Prilelia.Sage200.NLJournals.Server.Utility
{
    public static class ExtendedFunctions
    {
        /// <summary>
        /// Posted rows carry the instrument number, user name, posted date, narrative and
        /// instrument date, plus the URN and entry type converted to strings.
        /// </summary>
        public static List<JournalBrowseDTO> ConvertToPostedJournals(this PostedNominalAccountEntries postedNominalAccountEntries)
        {
            List<JournalBrowseDTO> journalBrowseDTOList = new List<JournalBrowseDTO>();
            foreach (PostedNominalAccountEntry postedNominalAccountEntry in (PersistentObjectCollection)postedNominalAccountEntries)
            {
                journalBrowseDTOList.Add(new JournalBrowseDTO(postedNominalAccountEntry.InstrumentNo, postedNominalAccountEntry.UserName, postedNominalAccountEntry.PostedDate, postedNominalAccountEntry.Narrative, postedNominalAccountEntry.InstrumentDate, postedNominalAccountEntry.URN.ToString(), postedNominalAccountEntry.EntryType.ToString()));
            }

            return journalBrowseDTOList;
        }

        public static List<JournalBrowseDTO> ConvertToUnpostedJournals(this PendingNominalBatchEntries pendingNominalBatchEntries)
        {
            List<JournalBrowseDTO> journalBrowseDTOList = new List<JournalBrowseDTO>();
            foreach (PendingNominalBatchEntry pendingNominalBatchEntry in (PersistentObjectCollection)pendingNominalBatchEntries)
            {
                // Pending rows put the entry's primary key value, as text, where posted rows carry
                // the instrument number. They leave the position that posted rows fill with the
                // URN as an empty string, and use the journal type description in the last
                // position.
                JournalBrowseDTO journalBrowseDTO = new JournalBrowseDTO(((PersistableBusinessObject)pendingNominalBatchEntry).PrimaryKey.Value.ToString(), pendingNominalBatchEntry.BatchCreatedBy, pendingNominalBatchEntry.BatchCreationDate, pendingNominalBatchEntry.BatchTitle, pendingNominalBatchEntry.BatchDate, "", pendingNominalBatchEntry.JournalTypeDescription);
                journalBrowseDTOList.Add(journalBrowseDTO);
            }

            return journalBrowseDTOList;
        }
    }
}
