/*
 * Reads and writes nominal ledger reconciliation sessions and their allocation lines, where each
 * line ties part of a posted nominal transaction's value to one session. A session is found by its
 * nominal account and a session number counted per account. The injected nominal account DAO turns
 * an account reference, cost centre and department into the stored nominal code, and it also
 * fetches posted transactions. An outstanding amount is the transaction's base-currency goods
 * value plus the sum of its stored allocations, with one session optionally left out. Creating or
 * updating a session saves the header first and then adds one allocation line for each non-zero
 * item.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

using NumberListDictionary =
    System.Collections.Generic.Dictionary<System.Decimal, System.Collections.Generic.List<System.Int64>>;

using Microsoft.VisualBasic.CompilerServices;

using Sage.Accounting;
using Sage.Accounting.Common;
using Sage.Accounting.CommonResources;
using Sage.Accounting.CustomerSupplier;
using Sage.Accounting.GoodsMovement;
using Sage.Accounting.Ledgering;
using Sage.Accounting.NominalLedger;
using Sage.Accounting.Remittances;
using Sage.Accounting.Tasks;
using Sage.Accounting.Tax;
using Sage.Accounting.TransactionLedgers;
using Sage.Common;
using Sage.Common.Collections;
using Sage.Common.CommonResources;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.Common.EnumerableOperations;
using Sage.Common.Expressions;
using Sage.Common.Instrumentation;
using Sage.Common.Result;
using Sage.Common.Serialisation;
using Sage.Common.Specifications;
using Sage.Common.Specifications.Attributes;
using Sage.Common.Validation;
using Sage.ObjectStore;

using Prilelia.API.Common;
using Prilelia.Sage200.Finance.Server.NominalReconciliation;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.DAO;

using sage = Sage.Accounting.NominalLedger;




namespace Prilelia.Sage200.NominalReconciliation.Server
{
    /// <summary>
    /// DAO for NominalReconciliation.
    /// </summary>
    public class NominalReconciliationSDAO : SageDAOBase, INominalReconciliationSDAO
    {
        /// <summary>
        /// Turns nominal code DTOs into stored nominal code objects and fetches posted transactions
        /// by ID or by account for the browse methods below.
        /// </summary>
        private INominalAccountSDAO _nominalAccountSDAO;
        private Filter _outstandFilter;


        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="daoServiceAggregate"></param>
        /// <param name="nominalAccountSDAO"></param>
        public NominalReconciliationSDAO(IDAOServiceAggregate daoServiceAggregate, INominalAccountSDAO nominalAccountSDAO) : base(daoServiceAggregate)
        {
            // The DAO is required because nearly every lookup below goes through it, so a null
            // argument fails here at construction and not later on first use.
            _nominalAccountSDAO = nominalAccountSDAO ?? throw new ArgumentNullException(nameof(nominalAccountSDAO));
        }



        /// <summary>
        /// Get All Reconciliation Sessions for Browse
        /// </summary>
        /// <returns>NominalReconciliationBrowseDTO</returns>
        public List<NominalReconciliationBrowseDTO> GetNLReconciliationSessions()
        {
            // Loads every session for every account and copies the account reference, cost centre
            // and department from each session's linked nominal account.
            PrileliaNLReconciliations tran = new PrileliaNLReconciliations();
            return tran.GetList().Cast<PrileliaNLReconciliation>()
                .Select(st => new NominalReconciliationBrowseDTO
                {
                    AccountNumber = st.NLNominalAccount.Reference,
                    CostCentre = st.NLNominalAccount.CostCentreCode,
                    Department = st.NLNominalAccount.DepartmentCode,
                    SessionID = st.Session,
                    SessionNarrative = st.Narrative,
                    User = st.CreatedBy,
                    DateCreated = st.DateCreated
                }).ToList();
        }


        /// <summary>
        /// Get All Reconciliation Sessions for Specified Nominal Account for Browse.
        /// </summary>
        /// <param name="nominalCode"></param>
        /// <returns></returns>
        public List<NominalReconciliationBrowseDTO> GetNLReconciliationSessions(NominalCodeDTO nominalCode)
        {
            // The DTO is first resolved to its stored nominal code so that sessions can be matched
            // on the account key. The code parts in each result are then copied from the passed
            // DTO, not read from the session.
            var nominalCodes = _nominalAccountSDAO.FetchNominalCodeObject(nominalCode);
            PrileliaNLReconciliations tran = new PrileliaNLReconciliations();
            return tran.GetList().Cast<PrileliaNLReconciliation>()
                .Where(st => st.NLNominalAccountDbKey == nominalCodes.NLNominalAccount)
                .Select(st =>
                {
                    NominalReconciliationBrowseDTO browse = new NominalReconciliationBrowseDTO();
                    browse.SessionID = st.Session;
                    browse.SessionNarrative = st.Narrative;
                    browse.User = st.CreatedBy;
                    browse.DateCreated = st.DateCreated;
                    browse.AccountNumber = nominalCode.AccountReference;
                    browse.CostCentre = nominalCode.CostCentre;
                    browse.Department=nominalCode.Department;
                    return browse;
                }).ToList();
        }


        /// <summary>
        /// Get Next Session Id 
        /// </summary>
        /// <param name="nlAccountDbKey"></param>
        /// <returns></returns>
        public short GetNextSessionID(int nlAccountDbKey)
        {
            // Session numbers are counted per nominal account, so only the sessions of the given
            // account decide the next number.
            PrileliaNLReconciliations sessions = new PrileliaNLReconciliations();

            // Get All Session IDs for a specific NL Account Code
            var sessionIDs = sessions.GetList().Cast<PrileliaNLReconciliation>()
                .Where(st => ((object)st.NLNominalAccountDbKey).Equals(nlAccountDbKey))
                .Select(st => st.Session).ToList();

            // GetNext Session ID
            var sessionID = sessionIDs.OrderBy(st => st).Select(sn => sn).Reverse().ElementAtOrDefault(0) + 1;

            // Sorting ascending and reversing puts the highest number first, and
            // ElementAtOrDefault gives 0 when the account has no sessions. Sessions 1, 2 and 5
            // give 6, and no sessions give 1. The sum is narrowed to short, which is the type of
            // the session number.
            return (short)sessionID;
        }


        /// <summary>
        /// Sums the stored allocations of one posted transaction across all sessions except the one
        /// whose session number equals excludeSessionID. A transaction with no allocation lines
        /// gives 0.
        /// </summary>
        public decimal FetchAllocatedAmount(long transactionID, int excludeSessionID)
        {
            // The collection is disposed when the method returns, which also happens on the early
            // return from inside the using block.
            using (var allEntries = new PrileliaNLReconciliationTrans())
            {
                // Clear All filters
                allEntries.Query.Filters.Clear();

                // Add filter for TransactionID
                allEntries.Query.Filters.Add(new Filter(
                    "NLPostedNominalTranDbKey",
                    FilterOperator.Equal,
                    transactionID));

                // Bring back PersistentObjects by executing Find
                allEntries.Find();

                var amountAllocated = 0.00m;

                //Iterate through Session entries
                foreach (PrileliaNLReconciliationTran entry in allEntries)
                {
                    // Ignore the Session we are allocating to

                    if (entry.NominalReconciliation.Session != excludeSessionID)
                    {
                        var allocation = entry.AllocatedAmount;
                        // Allocated amounts are stored as strings, so each one is parsed here. A
                        // value that is not a valid decimal makes decimal.Parse throw, and that
                        // aborts the whole sum.
                        amountAllocated = amountAllocated + decimal.Parse(allocation);
                    }
                }

                return amountAllocated;
            }
        }


        /// <summary>
        /// Returns goodsValueInBaseCurrency plus every stored allocation of the transaction, except
        /// those of the session whose key equals excludeSession. For example, goods of 100 with
        /// allocations of -40 in another session and -30 in the excluded one gives 60.
        /// </summary>
        public decimal GetReconciliationOutstandingAmount(long transactionID, decimal goodsValueInBaseCurrency, DbKey excludeSession)
        {
            {
                decimal allocsValue;
                if (_outstandFilter == null)
                {
                    _outstandFilter = new Filter(
                            "NLPostedNominalTranDbKey",
                            FilterOperator.Equal,
                            transactionID);
                }
                // Each call builds its own transaction filter from transactionID, so results do
                // not depend on which transaction an earlier call used.
                using (var allEntries = new PersistentPrileliaNLReconciliationTrans())
                {
                    var trans = new Filter(
                            "NLPostedNominalTranDbKey",
                            FilterOperator.Equal,
                            transactionID);
                    // Uncommitted rows are read, so allocations still being written by another
                    // session's save are counted as well.
                    allEntries.IsolationLevel = IsolationLevel.ReadUncommitted;
                    // Clear All filters
                    allEntries.Query.Filters.Clear();

                    // Add filter for TransactionID
                    allEntries.Query.Filters.Add(trans);

                    allocsValue = 0.00m;
                    // This key filter is also handed to the large data set operation as the filter
                    // it pages on.
                    var reconciliationFilter = new Filter("NominalReconciliationDbKey",
                                FilterOperator.NotEqual,
                                String.Empty);
                    allEntries.Query.Filters.Add(reconciliationFilter);
                    

                    // The rows are read in batches keyed on the allocation line's primary key,
                    // with 200000 passed as the batch size. The lambda's return value is not used;
                    // the sum builds up in the captured allocsValue.
                    LargeDataSetEnumerableOperation.Op(allEntries, reconciliationFilter, (o) => ((PersistentPrileliaNLReconciliationTran)o).PrimaryKey, 200000,
                        (view) =>
                        {
                            // The session key's original value is compared through the Visual
                            // Basic object comparison with binary rather than text comparison.
                            // Only lines of a different session are added.
                            if (!Operators.ConditionalCompareObjectEqual((view as PersistentPrileliaNLReconciliationTran).NominalReconciliation.PrimaryKey.OriginalValue, excludeSession, false))
                            {
                                allocsValue += decimal.Parse(Conversions.ToString((view as PersistentPrileliaNLReconciliationTran).AllocatedAmount));
                            }
                            return 0;
                        }
                    ).Evaluate();

                    return goodsValueInBaseCurrency + allocsValue;
                }
            }
        }


        /// <summary>
        /// Retrieve NLReconciliationSession with Allocated Transactions and Transaction field populated
        /// </summary>
        /// <param name="dataArgs">Accepts NLReconciliationDataServiceArgs and other BrowseGetDataArgs</param>
        /// <returns>List(of NominalReconciliationDTO)</returns>
        public List<NominalReconciliationDTO> GetNLReconciliationSessionWithTrans(Prilelia.DTO.Base.Models.BrowseGetDataArgs dataArgs)
        {
            // The cast throws InvalidCastException unless the caller passes
            // NLReconDataServiceArgs.
            NLReconDataServiceArgs nlReconArgs = (NLReconDataServiceArgs)dataArgs;
            List<NominalReconciliationDTO> result = new List<NominalReconciliationDTO>();
            foreach (NominalCodeAndSession nlCodeAndSession in nlReconArgs.Sessions)
            {
                // Cancellation is checked once per requested session. Sessions already built are
                // still returned, and WasCancelled tells the caller that the list is partial.
                if (dataArgs.Token.IsCancellationRequested)
                {
                    dataArgs.WasCancelled = true;
                    break;
                }

                NominalCode nl = _nominalAccountSDAO.FetchNominalCodeObject(nlCodeAndSession.NlCode);

                // An unknown nominal code stops the whole call and discards all sessions built so
                // far, instead of skipping only this one.
                if (nl == null)
                {
                    throw new ArgumentException("Invalid Nominal Code Used in call to GetNLReconciliationSessionWithTrans " +
                                                nlCodeAndSession.NlCode.AccountReference + "/" +
                                                nlCodeAndSession.NlCode.CostCentre + "/" +
                                                nlCodeAndSession.NlCode.Department);
                }

                using (PrileliaNLReconciliations reconSession = new PrileliaNLReconciliations())
                {
                    reconSession.Query.Filters.Add(new Filter { Name = "NLNominalAccount", Value = nl.NLNominalAccount });
                    reconSession.Query.Filters.Add(new Filter { Name = "Session", Value = nlCodeAndSession.SessionID });
                    // A session number with no match for the account adds nothing to the result
                    // and raises no error.
                    if (reconSession.First != null)
                    {
                        NominalReconciliationDTO reconciliation = CreateNominalReconciliationDTO(reconSession.First, nlCodeAndSession.NlCode);

                        // The key of this session is passed to GetReconciliationOutstandingAmount,
                        // so each line's outstanding amount covers all sessions except this one.
                        DbKey persKey = reconSession.First.NominalReconciliation;
                        foreach (PrileliaNLReconciliationTran item in reconSession.First.PrileliaNLReconciliationTrans.GetList())
                        {
                            List<long> transactionIDs = new List<long> { item.NLPostedNominalTranDbKey.ToInt64(null) };

                            // Each allocation line fetches its posted transaction separately by a
                            // one-element ID list, so the number of lookups grows with the number
                            // of lines.
                            var tran = _nominalAccountSDAO.GetNLTransactionsByID<NLTransactionDTO>(transactionIDs, dataArgs).FirstOrDefault();

                            var outstanding =  GetReconciliationOutstandingAmount(tran.TransactionID, tran.GoodsValueInBaseCurrency.Value, persKey);
                            NominalReconciliationDetailDTO reconDetail = new NominalReconciliationDetailDTO()
                            {
                                Reference = tran.Reference,
                                Note = item.Note,
                                AllocatedAmount = decimal.Parse(item.AllocatedAmount),
                                NominalReconciliationDate = item.DateCreated,
                                TransNarrative = tran.Narrative,
                                Source = tran.Source,
                                Debit = tran.Debit,
                                Credit = tran.Credit,
                                TransDate = tran.InstrumentDate,
                                TransactionID = tran.TransactionID,
                                OutstandingAmount = outstanding
                            };
                            reconciliation.NominalReconciliationItemList.Add(reconDetail);
                        }

                        result.Add(reconciliation);
                    }
                }
            }
            return result;
        }


        /// <summary>
        /// Create NominalReconciliationDTO from reconciliationDTO by mapping reconciliationSession belonging to NominalCode
        /// </summary>
        /// <param name="nominalReconciliation"></param>
        /// <param name="nominalCode"></param>
        /// <returns></returns>
        private NominalReconciliationDTO CreateNominalReconciliationDTO(PrileliaNLReconciliation nominalReconciliation, NominalCodeDTO nominalCode)
        {
            // A null session gives an empty DTO with no account or session data instead of
            // throwing.
            if (nominalReconciliation == null)
            {
                return new NominalReconciliationDTO();
            }
            // The session's key is narrowed from long to int for the reconciliation number.
            return new NominalReconciliationDTO
            {
                NominalReconciliationNumber = ((int)(long)nominalReconciliation.NominalReconciliation),
                SessionNarrative = nominalReconciliation.Narrative,
                SessionID = nominalReconciliation.Session,
                AccountReference = nominalCode.AccountReference,
                CostCentre = nominalCode.CostCentre,
                Department = nominalCode.Department,
                User = nominalReconciliation.CreatedBy,
            
            };
        }


        /// <summary>
        /// Creates a new session for the account named by the DTO and returns its new session
        /// number. Only items with a non-null, non-zero allocated amount become allocation lines.
        /// </summary>
        public short CreateNominalReconciliation(NominalReconciliationDTO NominalReconciliation)
        {
            // Null code parts count as empty strings on both sides, so a DTO with no department
            // matches a stored code whose department is null or empty.
            var nlCodes = new PersistentNominalCodes().GetList().Cast<PersistentNominalCode>().Where(
                st =>
                    ((st.AccountNumber ?? String.Empty) == (NominalReconciliation.AccountReference ?? String.Empty)) &
                    ((st.AccountCostCentre ?? String.Empty) == (NominalReconciliation.CostCentre ?? String.Empty)) &
                    ((st.AccountDepartment ?? String.Empty) == (NominalReconciliation.Department ?? String.Empty)));

            using (var recon = new PersistentPrileliaNLReconciliation())
            {
                // First() throws InvalidOperationException when no stored nominal code matches all
                // three parts, and then no session is created.
                recon.NLNominalAccount = nlCodes.First();
                // The next number is worked out before the header is saved. Two creates that run
                // at the same time for one account could therefore read the same highest number.
                recon.Session = GetNextSessionID((int)(long)nlCodes.First().NLNominalAccount);
                recon.Narrative = NominalReconciliation.SessionNarrative;
                recon.DateCreated = DateTime.Today;
                recon.CreatedBy = SageVersionProvider.ActiveUserName;
                // The header is saved before its allocation lines, because each line refers to
                // this saved session.
                recon.Update();

                List<NominalReconciliationDetailDTO> includedSessions = NominalReconciliation.NominalReconciliationItemList.Where(f =>
                    f.AllocatedAmount.HasValue && f.AllocatedAmount.Value != 0.00m).ToList();


                // This call disposes recon when it returns, so nothing after it may use recon
                // beyond reading Session.
                CreateIncludedInNominalReconciliation(recon, includedSessions);

                return recon.Session;
            }
        }


        /// <summary>
        /// Finds the session by account key and session number and overwrites its narrative. It
        /// also resets DateCreated to today and CreatedBy to the active user, so both show the last
        /// update and not the first creation. The method always returns null.
        /// </summary>
        public string UpdateNominalReconciliation(NominalReconciliationDTO nlRecon)
        {
            using (var nominalCode = _nominalAccountSDAO.FetchNominalCodeObject(new NominalCodeDTO(nlRecon.AccountReference, nlRecon.Department, nlRecon.CostCentre)))
            {
                using (var sessionRecon = new PrileliaNLReconciliations())
                {
                    sessionRecon.Query.Filters.Add(new Filter() { Name = "NLNominalAccountDbKey", Value = nominalCode.NLNominalAccount });
                    sessionRecon.Query.Filters.Add(new Filter() { Name = "Session", Value = nlRecon.SessionID });

                    // A session number with no match leaves reconciliation null, and the first
                    // property set on it throws.
                    PrileliaNLReconciliation reconciliation = sessionRecon.First;

                    using (reconciliation)
                    {
                        reconciliation.NLNominalAccount = nominalCode;
                        reconciliation.Narrative = nlRecon.SessionNarrative;
                        reconciliation.DateCreated = DateTime.Today;
                        reconciliation.CreatedBy = SageVersionProvider.ActiveUserName;
                        reconciliation.Update();

                        // Update Allocations
                        List<NominalReconciliationDetailDTO> includedSessions = nlRecon.NominalReconciliationItemList.Where(f =>
                            f.AllocatedAmount.HasValue && f.AllocatedAmount.Value != 0.00m).ToList();

                        // Allocation lines are only added here. Lines the session already holds
                        // are not removed by this method, so resubmitting the same items stores
                        // them again.
                        CreateIncludedInNominalReconciliation(reconciliation, includedSessions);
                    }
                }
            }

            return null;
        }



        /// <summary>
        /// Adds one allocation line per item to the given session, using the item's note or, when
        /// that is null or empty, the session narrative. The session object passed in is disposed
        /// when the method ends. The method always returns null.
        /// </summary>
        public string CreateIncludedInNominalReconciliation(PersistentPrileliaNLReconciliation persistentNominalReconciliation, List<NominalReconciliationDetailDTO> includedSessions)
        {
            using (persistentNominalReconciliation)
            {
                foreach (var item in includedSessions)
                {
                    var note = string.Empty;

                    if (string.IsNullOrEmpty(item.Note))
                    {
                        note = persistentNominalReconciliation.Narrative;
                    }
                    else
                    {
                        note = item.Note;
                    }

                    // The posted transaction is looked up by the item's transaction ID, and the
                    // key of the row found is what the line stores. An ID with no posted row
                    // leaves tran null.
                    PersistentNLPostedNominalTrans persTrans = new PersistentNLPostedNominalTrans();
                    persTrans.Query.Filters.Add(new Filter() { Name = "NLPostedNominalTran", Value = item.TransactionID });
                    PersistentNLPostedNominalTran tran = persTrans.First;

                    using (PersistentPrileliaNLReconciliationTran reconTrans = new PersistentPrileliaNLReconciliationTran())
                    {
                        reconTrans.NominalReconciliation = persistentNominalReconciliation;
                        reconTrans.Note = note;
                        reconTrans.DateCreated = DateTime.Today;
                        reconTrans.NLPostedNominalTranDbKey = tran.NLPostedNominalTran;
                        // The amount is stored as a string, which the reading methods above turn
                        // back into a decimal.
                        reconTrans.AllocatedAmount = Conversions.ToString(item.AllocatedAmount.Value);
                        reconTrans.Update();
                    }
                }
            }
            return null;
        }



        /// <summary>
        /// Returns posted transactions for either a given ID list or a whole nominal account, each
        /// with its outstanding amount worked out from all stored allocations. Transactions with an
        /// outstanding amount of zero are left out unless ShowFullyAllocatedTransactions is set.
        /// </summary>
        public List<NominalAccountItemsDetailDTO> GetPostedTransactionsAndOutstanding(Prilelia.DTO.Base.Models.BrowseGetDataArgs dataArgs)
        {

            // A null TransactionIDsToDownload selects the whole account below. Any non-null list,
            // even an empty one, selects the ID lookup.
            NLTransactionsDataServiceArgs param = (NLTransactionsDataServiceArgs)dataArgs;
            var nominalCode = param.NominalCode;


            var nominalCodes = _nominalAccountSDAO.FetchNominalCodeObject(nominalCode);

            List<NominalAccountItemsDetailDTO> results;

            // NL X Ray call
            if (param.TransactionIDsToDownload != null)
            {
                // An ID with no posted transaction comes back as null and is left out.
                results = _nominalAccountSDAO.GetNLTransactionsByID<NominalAccountItemsDetailDTO>(param.TransactionIDsToDownload, param)
                    .Where(x => x != null).ToList();

            }
            // NL Account Posted Transactions
            else
            {
                results = _nominalAccountSDAO.GetNLTransactionsByCode<NominalAccountItemsDetailDTO>(nominalCodes.NLNominalAccount, param);
            }
            // The IDs of the returned transactions are the only ones whose allocations are read.
            var tranIDs = results.Select(x => (long)x.TransactionID).ToList();

            // Maps each transaction ID, narrowed to int, to the sum of its stored allocations over
            // all sessions.
            var allocs = new Dictionary<int, decimal>();
            using (var recon = new PersistentPrileliaNLReconciliationTrans())
            {
                // IDs are queried in chunks of 2000 so that each IN filter stays bounded. The same
                // collection is reused, and its filters are cleared at the start of each chunk.
                foreach (List<long> ids in tranIDs.Split(2000))
                {
                    var idSet = ids.Select(x => (object)x).ToArray();
                    InFilter f = InFilter.CreateNew("NLPostedNominalTranDbKey", InOperator.Equal, idSet);
                    recon.IsolationLevel = IsolationLevel.ReadUncommitted;                    // Clear All filters
                    recon.Query.Filters.Clear();

                    recon.Query.Filters.Add(f);

                    // The primary key filter excludes rows without a key, and the large data set
                    // operation pages on it.
                    var keyFilter = new Filter(
                        (new PersistentPrileliaNLReconciliationTran())
                            .PrimaryKey, FilterOperator.NotEqual,
                        DbKey.Null);
                    recon.Query.Filters.Add(keyFilter);

                    LargeDataSetEnumerableOperation.Op(recon, keyFilter, (o) => ((PersistentPrileliaNLReconciliationTran)o).PrimaryKey, 200000,
                        (view) =>
                        {
                            var reconciliationTran = (PersistentPrileliaNLReconciliationTran)view;
                            // The first line seen for a transaction adds its entry, and later
                            // lines add to it. Lines of -100 and -150 for one transaction give
                            // -250.
                            if (allocs.ContainsKey((int)(long)reconciliationTran.NLPostedNominalTranDbKey))

                            {
                                allocs[(int)(long)reconciliationTran.NLPostedNominalTranDbKey] = allocs[(int)(long)reconciliationTran.NLPostedNominalTranDbKey] + Conversions.ToDecimal(reconciliationTran.AllocatedAmount);
                            }
                            else
                            {
                                allocs.Add(
                                    (int)(long)reconciliationTran.NLPostedNominalTranDbKey,
                                    Conversions.ToDecimal(reconciliationTran.AllocatedAmount));
                            }

                            return 0;
                        }
                    ).Evaluate();
                }
            }
            foreach (NominalAccountItemsDetailDTO dto in results)
            {
                // Outstanding amounts are set only when the caller asked for that field. Otherwise
                // OutstandingAmount keeps whatever the fetch put there.
                if (dataArgs.GetTheseFields.Contains("OutstandingAmount"))
                {
                    if (allocs.ContainsKey(dto.TransactionID))
                    {
                        // For example, goods of 250 with allocations summing to -250 give 0. That
                        // transaction is then removed below unless fully allocated transactions
                        // are to be shown.
                        dto.OutstandingAmount = dto.GoodsValueInBaseCurrency + allocs[dto.TransactionID];
                    }
                    else
                    {
                        dto.OutstandingAmount = dto.GoodsValueInBaseCurrency;
                    }
                }
            }
            if (!param.ShowFullyAllocatedTransactions)
            {
                results.RemoveAll(x => x.OutstandingAmount == Convert.ToDecimal(0));
            } 
            return results;
        }



        /// <summary>
        /// Lists, for one posted transaction, each allocation made to it in any session of the
        /// given nominal account, with the session number, amount, date and user.
        /// </summary>
        public List<NLReconciliationAllocationsDTO> GetNLReconciliationAllocationsByParameters(Prilelia.DTO.Base.Models.BrowseGetDataArgs dataArgs)
        {
            var reconciliations = new List<NLReconciliationAllocationsDTO>();
            NLTransactionsDataServiceArgs param = (NLTransactionsDataServiceArgs)dataArgs;
            var nominalCode = param.NominalCode;
            // Only the first ID is used; without a list no transaction is matched.
            var transactionID = param.TransactionIDsToDownload != null ? param.TransactionIDsToDownload[0] : 0;
            var nominalCodes = _nominalAccountSDAO.FetchNominalCodeObject(nominalCode);

            // NL X Ray call
            if (param.TransactionIDsToDownload != null)
            {
                // The transactions fetched here are not kept. The allocations are read separately
                // below.
                _nominalAccountSDAO.GetNLTransactionsByID<NLTransactionDTO>(param.TransactionIDsToDownload, param);

            }
            // NL Account Posted Transactions
            else
            {
                _nominalAccountSDAO.GetNLTransactionsByCode<NLTransactionDTO>(nominalCodes.NLNominalAccount, param);
            }

            using var allocations = new PrileliaNLReconciliations();

            // Clear All filters
            allocations.Query.Filters.Clear();

            // Add filter for NLNominalAccountID
            allocations.Query.Filters.Add(new Filter(
                "NLNominalAccountID",
                FilterOperator.Equal,
                nominalCodes.NLNominalAccount));

            // Bring back PersistentObjects by executing Find
            allocations.Find();

            //Iterate through each reconciliation
            foreach (PrileliaNLReconciliation reconciliation in allocations)
            {
                try
                {
                    // Only lines that belong to this session and point at the chosen transaction
                    // are kept. With no ID list, transaction ID 0 is used and no line is expected
                    // to match.
                    reconciliations.AddRange(reconciliation.PrileliaNLReconciliationTrans.GetList().Cast<PrileliaNLReconciliationTran>()
                        .Where(st => st.NominalReconciliationDbKey == reconciliation.NominalReconciliation && st.NLPostedNominalTranDbKey == (DbKey)transactionID)
                        .Select(st =>
                        {
                            return new NLReconciliationAllocationsDTO()
                            {
                                SessionID = reconciliation.Session,
                                AllocatedAmount = Conversions.ToDecimal(st.AllocatedAmount),
                                DateCreated = reconciliation.DateCreated,
                                User = reconciliation.CreatedBy
                            };
                        }).ToList());
                }
                catch (Exception)
                {
                    // Any exception while reading one session's lines skips only that session, so
                    // the result can leave out some sessions without any sign that it did.
                    continue;
                }
            }

            return reconciliations;
        }
    }
}
