/*
 * Reads nominal ledger journals from Sage 200 and turns them into DTOs for the journals API.
 * Posted journals come from posted-transaction views in two ways. A browse list is built by a
 * chunked, cancellable scan that keeps one row per identifier. A single journal is rebuilt from
 * all posted entries that share an instrument number. Held journals come from pending nominal
 * batch entries, found by title or primary key, and their detail lines go through a shared helper
 * that looks up each nominal account's name. Fixed code lists give the journal type and posting
 * option strings that those DTOs carry.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Prilelia.API.Types;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Prilelia.Sage200.NLJournals.Server.Utility;
using Prilelia.Sage200.NLJournals.Server.Views;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.DAO;
using Microsoft.VisualBasic.CompilerServices;
using Sage.Accounting;
using Sage.Accounting.NominalLedger;
using Sage.Accounting.TaxModule.Views;
using Sage.Common.Data;
using Sage.Common.EnumerableOperations;
using Sage.ObjectStore;

namespace Prilelia.Sage200.NLJournals.Server
{
    public class NLJournalSDAO : SageDAOBase, INLJournalSDAO
    {
        /// <summary>
        /// Supplies nominal code objects so that held journal lines can carry the account name;
        /// Ensure.IsNotNull checks it before it is stored.
        /// </summary>
        private readonly INominalAccountSDAO _nominalAccountSDAO;

        public NLJournalSDAO(IDAOServiceAggregate daoServiceAggregate, INominalAccountSDAO nominalAccountSDAO) : base(
            daoServiceAggregate)
        {
            Ensure.IsNotNull(nameof(nominalAccountSDAO), nominalAccountSDAO, null);
            _nominalAccountSDAO = nominalAccountSDAO;
        }

        #region INLJournalSDAO Members

        /// <summary>
        /// Collects every posted entry row with a non-blank Identifier and reports progress as it
        /// goes, then reduces the rows to one per Identifier. The counter and the progress text
        /// count rows before that reduction, so duplicate rows still add to the count.
        /// </summary>
        List<JournalBrowseDTO> INLJournalSDAO.GetPostedJournals(BrowseGetDataArgs dataArgs)
        {
            var postedJournals = new List<JournalBrowseDTO>();

            var dbTransEntries = new NLPostedTransViews();

            // Size of each chunk that the large-data-set operation reads, so the rows are not all
            // loaded at once.
            const int chunkSize = 1000;

            var keyFilter = new Filter("InstrumentNo", FilterOperator.NotLike, -1);
            
            dbTransEntries.Query.Filters.Add(keyFilter);

            var counter = 0;

            // Declared before it is assigned so that the callback below can refer to it and set
            // Cancel.
            LargeDataSetEnumerableOperation operation = null;

            operation = LargeDataSetEnumerableOperation.Op(dbTransEntries, keyFilter,
                GetKey, chunkSize, postedEntry =>
                {
                    // Cancellation is checked on each row. Setting Cancel asks the operation to
                    // stop, and WasCancelled records that the caller's token fired. The current
                    // row is still processed below.
                    if (dataArgs.Token.IsCancellationRequested)
                    {
                        dataArgs.WasCancelled = true;
                        operation.Cancel = true;
                    }

                    // The scan hands each row over as an object; here it is cast to a posted
                    // transaction view.
                    var nlJournalDto = (NLPostedTransView)postedEntry;

                    var postedJournal = new JournalBrowseDTO(nlJournalDto.InstrumentNo, nlJournalDto.UserName,
                        nlJournalDto.PostedDate, nlJournalDto.Narrative, nlJournalDto.InstrumentDate,
                        nlJournalDto.URN, "");

                    // Rows whose Identifier is null, empty or whitespace are dropped and are not
                    // counted.
                    if (!string.IsNullOrWhiteSpace(postedJournal.Identifier))
                    {
                        postedJournals.Add(postedJournal);

                        counter++;

                        // Progress is reported on every fifth kept row: rows 5, 10, 15 and so on.
                        if (counter % 5 == 0)
                        {
                            dataArgs.ProgressAction?.Invoke($"{counter} records read");
                        }
                    }

                    // The callback's return value is not used, because rows are gathered into
                    // postedJournals instead.
                    return null;
                });

            operation.Evaluate();

            // This final report gives the exact total even when it is not a multiple of five. With
            // 12 kept rows, the messages read 5, 10 and then 12.
            dataArgs.ProgressAction?.Invoke($"{counter} records read");

            // GroupBy keeps groups in first-seen order and First takes the earliest row, so each
            // Identifier appears once, at the position where it was first read.
            var journalBrowseDtoList = postedJournals.GroupBy(PostedJournalDTO => PostedJournalDTO.Identifier)
                .Select(x => x.First()).ToList();

            return journalBrowseDtoList;
        }

        /// <summary>
        /// Key for the chunked scan: each posted entry is keyed by its instrument number, the same
        /// column that the key filter uses.
        /// </summary>
        protected override object GetKey(object postedEntry)
        {
            return ((NLPostedTransView)postedEntry).InstrumentNo;
        }

        /// <summary>
        /// Builds one posted journal. The header comes from the first matching entry, and each
        /// entry becomes a detail line. Throws when no entry has this instrument number.
        /// </summary>
        public NLJournalDTO GetPostedJournal(string instrumentNumber)
        {
            // Exact match on InstrumentNo, with no extra filter and with paging off, so every
            // entry of the journal is loaded.
            var nlPostedTransViewses = ConfigureQuery(instrumentNumber, FilterOperator.Equal, null);

            if (nlPostedTransViewses.IsEmpty)
            {
                throw new Exception($"Journal number '{instrumentNumber}' does not exist.");
            }

            // Header fields come from the first entry only; JournalDate keeps just the date part
            // of InstrumentDate.
            var dbJournal = nlPostedTransViewses[0];
            var returnValue = new NLJournalDTO
            {
                JournalDate = dbJournal.InstrumentDate.Date,
                PostedDate = dbJournal.PostedDate,
                Reference = dbJournal.InstrumentNo,
                Narrative = dbJournal.Narrative,
                JournalType = "POST"
            };

            var count = 0;

            foreach (PostedNominalAccountEntry dbJournalDetail in nlPostedTransViewses)
            {
                // The account type text is the enum name with "NominalAccountType" removed.
                var nlJournalDetail = new NLJournalDetailDTO
                {
                    NominalAccountDTO =
                    {
                        AccountReference = dbJournalDetail.NominalCode.NominalSpecification.Reference,
                        CostCentre = dbJournalDetail.NominalCode.NominalSpecification.CostCentre,
                        Department = dbJournalDetail.NominalCode.NominalSpecification.Department,
                        Name = dbJournalDetail.NominalCode.Name
                    },
                    CreditAmount = dbJournalDetail.CreditValue,
                    DebitAmount = dbJournalDetail.DebitValue,
                    Narrative = dbJournalDetail.Narrative,
                    TransactionAnalysisCode = dbJournalDetail.TransactionAnalysisCode,
                    AccountType = dbJournalDetail.NominalCode.NominalAccountType.ToString()
                        .Replace("NominalAccountType", string.Empty)
                };

                returnValue.JournalDetailDTOList.Add(nlJournalDetail);

                count++;

                // Once the last entry has been added, the tax entries from that entry's drill-down
                // are appended as extra detail lines that hold only tax fields.
                if (nlPostedTransViewses.Count == count)
                {
                    foreach (TaxAccountEntryView taxAccountEntry in dbJournalDetail.TransactionDrillDown.TaxEntries)
                    {
                        var taxData = new NLJournalDetailDTO
                        {
                            TaxCodeShort = Conversions.ToShort(taxAccountEntry.Code),
                            TaxCodeDescription = taxAccountEntry.Name,
                            TaxRate = taxAccountEntry.TaxRate.ToString(),
                            TaxTypeDescription = Sage.Common.Helper.EnumHelper.EnumToText(taxAccountEntry.EntryType)
                        };

                        returnValue.JournalDetailDTOList.Add(taxData);
                    }
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Explicit interface member that forwards to the internal method, which code in the same
        /// assembly can call directly.
        /// </summary>
        NLJournalDTO INLJournalSDAO.GetUnpostedJournal(string instrumentNumber)
        {
            return GetUnpostedJournal(instrumentNumber);
        }

        /// <summary>
        /// Loads a held journal whose batch title equals the given text. It uses the first match
        /// when several batches share that title and throws when there is none.
        /// </summary>
        internal NLJournalDTO GetUnpostedJournal(string instrumentNumber)
        {
            var pendingEntries = PendingNominalBatchEntriesFactory.Factory.CreateNew();

            var filter = new Query();
            filter.Filters.Add(new Filter("BatchTitle", FilterOperator.Equal, instrumentNumber));
            pendingEntries.Find(filter);
            pendingEntries.Refresh();

            if (pendingEntries.IsEmpty)
            {
                throw new Exception("Journal number '" + instrumentNumber + "' does not exist.");
            }

            var journalToEdit = pendingEntries[0];
            var returnValue = new NLJournalDTO();

            returnValue.JournalDate = journalToEdit.BatchDate;
            returnValue.PostedDate = journalToEdit.JournalInstrument.PostedDate;
            returnValue.Reference = journalToEdit.BatchReferenceNo;
            returnValue.Narrative = journalToEdit.BatchTitle;

            // Maps the Sage journal type to posting option text; any other type leaves
            // PostingOptions unset at this point.
            switch (journalToEdit.JournalType)
            {
                case EnumJournalType.Recurring:
                    returnValue.PostingOptions = "RECURRING";
                    break;
                case EnumJournalType.Reversing:
                    returnValue.PostingOptions = "REVERSING";
                    break;
                case EnumJournalType.Single:
                    returnValue.PostingOptions = "SINGLE";
                    break;
            }

            // Every pending batch is reported as HOLD, one of the codes returned by
            // GetJournalTypes.
            returnValue.JournalType = "HOLD";

            // Sets the posting option again and adds the reversing date, or the recurrence count
            // and dates.
            PopulateUnpostedJournalType(ref journalToEdit, returnValue);

            foreach (PendingNominalBatchEntryItem journalItem in journalToEdit.PendingNominalBatchItems)
            {
                returnValue.JournalDetailDTOList.Add(GenerateUnpostedJournalDetail(journalItem));
            }

            return returnValue;
        }

        /// <summary>
        /// Builds the held list from a fresh pending batch collection. dataArgs is not used, so
        /// this path has no progress reporting or cancellation.
        /// </summary>
        List<JournalBrowseDTO> INLJournalSDAO.GetHeldJournals(BrowseGetDataArgs dataArgs)
        {
            return
                PendingNominalBatchEntriesFactory.Factory.CreateNew().ConvertToUnpostedJournals();
        }

        /// <summary>
        /// Loads one held journal by primary key. Read reports whether a row with that key exists,
        /// and a miss throws. The rest follows the same steps as GetUnpostedJournal.
        /// </summary>
        public NLJournalDTO GetHeldJournal(int primaryKey)
        {
            var pendingNominalBatchEntry = PendingNominalBatchEntryFactory.Factory.CreateNew();
            pendingNominalBatchEntry.PrimaryKey.Value = primaryKey;
            var found = pendingNominalBatchEntry.Read();

            if (pendingNominalBatchEntry == null || !found)
            {
                throw new Exception($"Journal number '{primaryKey}' does not exist.");
            }

            var returnValue = new NLJournalDTO
            {
                JournalDate = pendingNominalBatchEntry.BatchDate,
                PostedDate = pendingNominalBatchEntry.JournalInstrument.PostedDate,
                Reference = pendingNominalBatchEntry.BatchReferenceNo,
                Narrative = pendingNominalBatchEntry.BatchTitle
            };

            switch (pendingNominalBatchEntry.JournalType)
            {
                case EnumJournalType.Recurring:
                    returnValue.PostingOptions = "RECURRING";
                    break;
                case EnumJournalType.Reversing:
                    returnValue.PostingOptions = "REVERSING";
                    break;
                case EnumJournalType.Single:
                    returnValue.PostingOptions = "SINGLE";
                    break;
            }

            returnValue.JournalType = "HOLD";

            PopulateUnpostedJournalType(ref pendingNominalBatchEntry, returnValue);

            foreach (PendingNominalBatchEntryItem pendingNominalBatchEntryItem in pendingNominalBatchEntry
                .PendingNominalBatchItems)
            {
                returnValue.JournalDetailDTOList.Add(GenerateUnpostedJournalDetail(pendingNominalBatchEntryItem));
            }

            return returnValue;
        }

        /// <summary>
        /// Fills in the posting option and its extra data. Reversing journals get ReverseDate;
        /// recurring ones get the number of recurrence dates and each date in collection order.
        /// Single adds nothing more, and any other journal type changes nothing.
        /// </summary>
        private void PopulateUnpostedJournalType(ref PendingNominalBatchEntry unpostedJournal,
            NLJournalDTO unpostedJournalDto)
        {
            switch (unpostedJournal.JournalType)
            {
                case EnumJournalType.Single:
                    unpostedJournalDto.PostingOptions = "SINGLE";
                    break;
                case EnumJournalType.Reversing:
                    unpostedJournalDto.PostingOptions = "REVERSING";
                    unpostedJournalDto.ReversingDate = unpostedJournal.ReverseDate;
                    break;
                case EnumJournalType.Recurring:
                    unpostedJournalDto.PostingOptions = "RECURRING";
                    unpostedJournalDto.NoOfRecurrences = unpostedJournal.RecurringDates.Count;

                    foreach (RecurringNominalJournalEntryDate nominalJournalEntryDate in unpostedJournal
                        .RecurringDates)
                    {
                        unpostedJournalDto.RecurringDates.Add(nominalJournalEntryDate.RecurringDate);
                    }

                    break;
            }
        }

        /// <summary>
        /// Maps one pending batch item to a detail line. The nominal code is fetched only for its
        /// Name; the reference, cost centre and department come from the item itself.
        /// </summary>
        private NLJournalDetailDTO GenerateUnpostedJournalDetail(
            PendingNominalBatchEntryItem pendingNominalBatchEntryItem)
        {
            var journalDetailDto = new NLJournalDetailDTO();
            var nominalCode =
                _nominalAccountSDAO.FetchNominalCodeObject(pendingNominalBatchEntryItem.AccountNumber,
                    pendingNominalBatchEntryItem.CostCentre,
                    pendingNominalBatchEntryItem.Department);


            journalDetailDto.NominalAccountDTO.CostCentre = pendingNominalBatchEntryItem.CostCentre;
            journalDetailDto.NominalAccountDTO.Department = pendingNominalBatchEntryItem.Department;
            journalDetailDto.NominalAccountDTO.Name = nominalCode.Name;
            journalDetailDto.NominalAccountDTO.AccountReference = pendingNominalBatchEntryItem.AccountNumber;
            journalDetailDto.CreditAmount = pendingNominalBatchEntryItem.CreditAmount;
            journalDetailDto.DebitAmount = pendingNominalBatchEntryItem.DebitAmount;
            journalDetailDto.TransactionAnalysisCode = pendingNominalBatchEntryItem.TransactionAnalysisCode;
            journalDetailDto.TaxCodeDescription = pendingNominalBatchEntryItem.TaxCode.Name;
            journalDetailDto.TaxCodeShort = pendingNominalBatchEntryItem.TaxCode.Code;
            journalDetailDto.TaxRate = pendingNominalBatchEntryItem.TaxCode.Rate.ToString();
            // The tax type text drops any "/" and the word "TaxType" from the enum name, and the
            // account type text drops "NominalAccountType".
            journalDetailDto.TaxTypeDescription = pendingNominalBatchEntryItem.TaxType.ToString()
                .Replace("/", string.Empty).Replace("TaxType", string.Empty);
            journalDetailDto.AccountType = pendingNominalBatchEntryItem.NominalAccountType.ToString()
                .Replace("NominalAccountType", string.Empty);
            journalDetailDto.Narrative = pendingNominalBatchEntryItem.Narrative;
            return journalDetailDto;
        }

        #endregion

        #region Private Methods

        /// <summary>
        ///     Returns the nominal transactions from the applied filter.
        /// </summary>
        /// <param name="value">The instrument number to filter on.</param>
        /// <param name="operator">The operator applied to the instrument number.</param>
        /// <param name="keyFilter">An optional additional filter.</param>
        private PostedNominalAccountEntries ConfigureQuery(string value, FilterOperator @operator, Filter keyFilter)
        {
            var nominalTransactions = NominalModuleFactory.Factory.Fetch().PostedEntries;
            nominalTransactions.Query.Sorts.Add(new Sort("InstrumentNo", false));

            if (keyFilter != null)
            {
                nominalTransactions.Query.Filters.Add(keyFilter);
            }

            // A null or empty value adds no instrument filter, which leaves every posted entry
            // open to the query apart from keyFilter.
            if (!string.IsNullOrEmpty(value))
            {
                nominalTransactions.Query.Filters.Add(new Filter("InstrumentNo", @operator, value));
            }

            // Paging is switched off so that the whole result set comes back at once.
            nominalTransactions.Query.AllowPaging = AllowPagingType.NoPaging;

            return nominalTransactions;
        }

        #endregion

        /// <summary>
        /// The codes match the JournalType strings that this class writes: HOLD for pending batches
        /// and POST for posted journals.
        /// </summary>
        internal List<CodeAndNameDTO> GetJournalTypes()
        {
            return new List<CodeAndNameDTO>
            {
                new CodeAndNameDTO("HOLD", "HOLD"),
                new CodeAndNameDTO("POST", "POST")
            };
        }

        List<CodeAndNameDTO> INLJournalSDAO.GetJournalTypes()
        {
            return GetJournalTypes();
        }

        /// <summary>
        /// The codes match the PostingOptions strings set from EnumJournalType when held journals
        /// are read.
        /// </summary>
        internal List<CodeAndNameDTO> GetPostingOptions()
        {
            return new List<CodeAndNameDTO>
            {
                new CodeAndNameDTO("SINGLE", "SINGLE"),
                new CodeAndNameDTO("REVERSING", "REVERSING"),
                new CodeAndNameDTO("RECURRING", "RECURRING")
            };
        }

        List<CodeAndNameDTO> INLJournalSDAO.GetPostingOptions()
        {
            return GetPostingOptions();
        }
    }
}
