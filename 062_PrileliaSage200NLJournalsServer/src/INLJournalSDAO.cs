/*
 * Declares the data access contract, on top of ISageBaseDAO, for reading nominal ledger journals.
 * It covers browse lists and single journals for posted, held and unposted journals, plus
 * code-and-name lists of posting options and journal types.
 */
using System.Collections.Generic;
using Sage.Common.DataAccess;
using Sage.ObjectStore;

using Sage.Accounting.NominalLedger;
using Sage.Accounting.SystemManager;
using Sage.Common.Logging;
using log4net;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.NLJournals.Server.Utility;
using Prilelia.DTO.Base;


namespace Prilelia.Sage200.NLJournals.Server
{
    public interface INLJournalSDAO : ISageBaseDAO
    {
        List<JournalBrowseDTO> GetPostedJournals(BrowseGetDataArgs dataArgs);
        NLJournalDTO GetPostedJournal(string instrumentNumber);
        List<JournalBrowseDTO> GetHeldJournals(BrowseGetDataArgs dataArgs);
        /// <summary>
        /// Held journals are fetched by an integer primary key, while posted and unposted ones are
        /// fetched by instrument number.
        /// </summary>
        NLJournalDTO GetHeldJournal(int primaryKey);
        List<CodeAndNameDTO> GetPostingOptions();
        List<CodeAndNameDTO> GetJournalTypes();

        NLJournalDTO GetUnpostedJournal(string instrumentNumber);
    }
}
