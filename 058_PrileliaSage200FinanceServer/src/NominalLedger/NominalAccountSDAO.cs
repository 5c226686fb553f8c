/*
 * Reads Sage 200 nominal ledger data for the server: cost centre and department lists, nominal
 * accounts as browse rows, single nominal codes matched on account number, cost centre and
 * department, and posted nominal transactions. Large reads go through
 * LargeDataSetEnumerableOperation. It is given the query, the "greater than" continue filter
 * already added to that query, a key selector and a chunk size, and it calls back once per row.
 * Each callback adds to a local list and returns null. The cached lookup stores nominal codes in
 * the process-level cache named NominalCodeObjectCache, under a NominalCodeKey string.
 */
#region Directives

using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Utility;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.NominalLedger.Views;
using Sage.Accounting.SystemManager;
using Sage.Common.Data;
using Sage.Common.EnumerableOperations;
using Sage.ObjectStore;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Sage.Accounting;
using Sage.Accounting.NominalLedger;
using Prilelia.API.Common;
using Sage.Accounting.Common;

#endregion Directives

namespace Prilelia.Sage200.Finance.Server.NominalLedger
{
    public class NominalAccountSDAO : SageDAOBase, INominalAccountSDAO
    {
        #region Constructor

        public NominalAccountSDAO(IDAOServiceAggregate daoServiceAggregate) : base(daoServiceAggregate )
        {
        }

        #endregion Constructor

        #region Fields
        #endregion Fields

        #region Methods

        /// <summary>
        /// Each call creates a new cost centre collection and maps every item to a code and name
        /// pair, in the order the collection enumerates them.
        /// </summary>
        public List<CodeAndNameDTO> GetCostCentres()
        {
            return Sage.Accounting.SystemManager.CostCentresFactory.Factory.CreateNew().Cast<CostCentre>()
                .Select(costCentre => new CodeAndNameDTO(costCentre.Code, costCentre.Name)).ToList();
        }

        /// <summary>
        /// Same mapping as GetCostCentres, over the department collection.
        /// </summary>
        public List<CodeAndNameDTO> GetDepartments()
        {
            return Sage.Accounting.SystemManager.DepartmentsFactory.Factory.CreateNew().Cast<Department>()
                .Select(department => new CodeAndNameDTO(department.Code, department.Name)).ToList();
        }

        /// <summary>
        /// Returns every non-group nominal account as a browse row. The group test runs in memory
        /// on each row, so group accounts are still read from the database and then dropped.
        /// </summary>
        public List<NominalAccountBrowseDTO> GetNominalAccounts()
        {
            var result = new List<NominalAccountBrowseDTO>();
			
           var nominalCodes = new NominalAccountViews();
           int chunkSize = 10000;

            // The continue filter starts at DbKey.Null and is handed, together with GetKey, to the
            // chunked read, which reads 10000 rows per chunk.
            var filterKey = DbKey.Null;
            var nominalContinueFilter = new Filter("NLNominalAccountID", FilterOperator.GreaterThan, filterKey);
            nominalCodes.Query.Filters.Add(nominalContinueFilter);
            LargeDataSetEnumerableOperation.Op(nominalCodes, nominalContinueFilter, GetKey,
                    chunkSize, nominalCode =>
                    {
                        var nominalAccountView = (NominalAccountView)nominalCode;
                        // Only an AccountType of exactly "Group" is skipped, because string
                        // inequality in C# is ordinal and case-sensitive.
                        if (nominalAccountView.AccountType != "Group")
                        {
                            result.Add(CreateNominalBrowseDTO(nominalAccountView));
                        }
                        return null;
                    }).Evaluate();

            return result;
        }

        /// <summary>
        /// Unlike GetNominalAccounts, the journal and group conditions are query filters here. Only
        /// accounts that allow journal posting and are not group accounts come back from the
        /// database.
        /// </summary>
        public List<NominalAccountBrowseDTO> GetNominalAccountsForNLJournals()
        {
            var result = new List<NominalAccountBrowseDTO>();

            var nominalCodes = new NominalAccountViews();
            int chunkSize = 10000;

            var filterKey = DbKey.Null;
            var nominalContinueFilter = new Filter("NLNominalAccountID", FilterOperator.GreaterThan, filterKey);
            nominalCodes.Query.Filters.Add(nominalContinueFilter);
            nominalCodes.Query.Filters.Add(new Filter("AllowJournalsToBePosted", true));
            nominalCodes.Query.Filters.Add(new Filter("AccountType", FilterOperator.NotEqual,"Group"));
            LargeDataSetEnumerableOperation.Op(nominalCodes, nominalContinueFilter, GetKey,
                    chunkSize, nominalCode =>
                    {
                        result.Add(CreateNominalBrowseDTO((NominalAccountView)nominalCode));
                        return null;
                    }).Evaluate();

            return result;
        }

        /// <summary>
        /// Key selector for the chunked reads over NominalAccountViews. It returns
        /// NLNominalAccountID, the column that the continue filters in GetNominalAccounts and
        /// GetNominalAccountsForNLJournals compare.
        /// </summary>
        protected override object GetKey(object nominalCodeView)
        {
            var pView = (NominalAccountView) nominalCodeView;
            return pView.NLNominalAccountID;
        }
        
        /// <summary>
        /// Matches on the view columns AccountNumber, AccountCostCentre and AccountDepartment and
        /// maps the first row. Returns null, not an empty row, when nothing matches.
        /// </summary>
        public NominalAccountBrowseDTO FetchBrowseDTO(string accountReference, string costCentre, string department)
        {
            using (NominalAccountViews nominalAccounts = new NominalAccountViews())
            {
                nominalAccounts.Query.Filters.Add(new Filter("AccountNumber", accountReference));
                nominalAccounts.Query.Filters.Add(new Filter("AccountCostCentre", costCentre));
                nominalAccounts.Query.Filters.Add(new Filter("AccountDepartment", department));

                if (nominalAccounts.First != null)
                {
                    return CreateNominalBrowseDTO(nominalAccounts.First);
                }
            }
            return null;
        }

        /// <summary>
        /// Goes through the uncached lookup, so every call queries the nominal codes.
        /// </summary>
        public bool Exists(NominalCodeDTO nominalCode)
        {
            return (FetchNominalCodeObject(nominalCode) != null);
        }

        public NominalCode FetchNominalCodeObject(NominalCodeDTO nominalCode)
        {
            return this.FetchNominalCodeObject(nominalCode.AccountReference, nominalCode.CostCentre, nominalCode.Department);
        }

        /// <summary>
        /// Filters are cleared first so only the three given conditions apply. The nominal code
        /// columns here are DepartmentCode and CostCentreCode, not the view column names used in
        /// FetchBrowseDTO. When several codes match, the first one is returned.
        /// </summary>
        public NominalCode FetchNominalCodeObject(string accountNumber, string costCentre, string department)
        {
            using (var nominalCodes = NominalCodesFactory.Factory.CreateNew())
            {
                nominalCodes.Query.Filters.Clear();
                nominalCodes.Query.Filters.Add(new Filter("AccountNumber", accountNumber));
                nominalCodes.Query.Filters.Add(new Filter("DepartmentCode", department));
                nominalCodes.Query.Filters.Add(new Filter("CostCentreCode", costCentre));
                nominalCodes.Find();
                if (nominalCodes.IsEmpty)
                {
                    return null;
                }
                return nominalCodes.First;
            }
        }

        /// <summary>
        /// On a miss, the cache manager gets the key string and the FetchNominalCodeObject method
        /// group as its loader. The fixed-width key format lets a key string be split back into its
        /// three parts.
        /// </summary>
        public NominalCode FetchNominalCodeObject(NominalCodeDTO nominalCode, ICacheManager cacheManager)
        {
            var nomKey = new NominalCodeKey(nominalCode);
            var isCacheUsed = false;
            return (NominalCode)cacheManager.GetCacheItem(CacheLevel.ProcessLevel, "NominalCodeObjectCache", nomKey.Key,
                FetchNominalCodeObject, ref isCacheUsed);
        }

        /// <summary>
        /// Parses a key built by NominalCodeKey.GetKey back into its parts and then runs the
        /// uncached lookup. A key shorter than 14 characters makes the parse throw.
        /// </summary>
        public NominalCode FetchNominalCodeObject(string key)
        {
            var nomKey = new NominalCodeKey(key);
            return FetchNominalCodeObject(nomKey);
        }

        /// <summary>
        /// A null view gives an empty DTO rather than null. The nested initializers set Code on the
        /// CostCentre and Department objects the DTO already holds; they do not create new ones.
        /// They therefore rely on NominalAccountBrowseDTO creating those members itself.
        /// </summary>
        private NominalAccountBrowseDTO CreateNominalBrowseDTO(NominalAccountView nominalCode)
        {
            if (nominalCode == null)
                return new NominalAccountBrowseDTO();

            return new NominalAccountBrowseDTO
            {
                Reference = nominalCode.AccountNumber,
                CostCentre = { Code = nominalCode.AccountCostCentre },
                Department = { Code = nominalCode.AccountDepartment },
                Name = nominalCode.AccountName,
                Type = nominalCode.AccountType,
                ReportingCategoryDescription = nominalCode.ReportCategoryDescription
            };

        }

        /// <summary>
        /// Uncached. Returns null when no account matches the three parts; otherwise returns that
        /// code's NominalSpecification.
        /// </summary>
        public Sage.Accounting.Common.NominalSpecification GetNominalSpecification(string accountNumber, string costCentre, string department)
        {
            var nominalCode = FetchNominalCodeObject(accountNumber, costCentre, department);
            if (nominalCode == null) return null;
            return nominalCode.NominalSpecification;
        }

        /// <summary>
        /// As above, through the cached account lookup; null when no account matches.
        /// </summary>
        public Sage.Accounting.Common.NominalSpecification GetNominalSpecification(NominalCodeDTO nominalCode, ICacheManager cacheManager)
        {
            return FetchNominalCodeObject(nominalCode, cacheManager)?.NominalSpecification;
        }

        /// <summary>
        /// Builds browse rows that hold only the requested fields. NLNominalAccountID is always
        /// selected as well, because the continue filter below compares that column.
        /// </summary>
        public List<object> NominalAccountsByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            var dao = new NominalAccountViews();

            var postedDao = new NominalAccountPostedViews();

            var viewFields = new NominalAccountView().Fields
            .Where(f => dataArgs.GetTheseFields.Contains(f.Name)|| f.Name == "NLNominalAccountID")
            .ToList();
            // Collects requested names that match no view field; null names are compared as empty
            // strings.
            var nonViewFields = dataArgs.GetTheseFields.Where(f => !viewFields.Any(vf => (vf.Name ?? "") == (f ?? "")));
            var columnMapper = new Dictionary<Field, Func<Field, NominalAccountView, object>>();
            foreach (Field field in viewFields)
            {
                columnMapper.Add(field, ExtensionMethods.GetValueFromField);
                dao.Query.Columns.Add(new Column(field));
            }
            // If any requested name is not a view field, the NLAccountNumber column is selected as
            // well.
            if (nonViewFields != null && nonViewFields.Any())
            {
                dao.Query.Columns.Add(new Column("NLAccountNumber"));
            }

            // Journal filters apply only when the arguments are NominalAccountsDataServiceArgs
            // with GetNotAllowedJournalAccounts set to false. Other argument types get no journal
            // filter.
            var args = dataArgs as NominalAccountsDataServiceArgs;
            if (args != null && !args.GetNotAllowedJournalAccounts)
            {
                dao.Query.Filters.Add(new Filter("AllowJournalsToBePosted", true));
                dao.Query.Filters.Add(new Filter("AccountType", FilterOperator.NotEqual, "Group"));
            }

            var activeArgs = dataArgs as ActiveBrowseGetDataArgs;
            // Inactive accounts are left out only when the Sage version value is above 19 and the
            // arguments are ActiveBrowseGetDataArgs with GetInactive set to false. Only status id
            // 0 is kept.
            if (SageVersionProvider.SageVersion > 19 && activeArgs != null && !activeArgs.GetInactive)
            {
                dao.Query.Filters.Add(new Filter("SYSAccountStatusID", FilterOperator.Equal, 0));
            }

            // The continue filter starts from an empty string. The group filter is added whatever
            // the arguments say, so group accounts are always excluded, even when the journal
            // branch above already added the same condition.
            var nominalContinueFilter = new Filter("NLNominalAccountID", FilterOperator.GreaterThan, string.Empty);
            dao.Query.Filters.Add(nominalContinueFilter);
            dao.Query.Filters.Add(new Filter("AccountType", FilterOperator.NotEqual, "Group"));

            // A null code list means all accounts, sorted by account number, cost centre name and
            // department name. A non-empty list restricts the rows to those account numbers and
            // adds no sort. An empty, non-null list adds neither a filter nor a sort.
            if (dataArgs.GetTheseCodes != null)
            {
                if (dataArgs.GetTheseCodes.Count > 0)
                {
                    var codeFilter = InFilter.CreateNew("AccountNumber", Sage.Common.Expressions.InOperator.In, dataArgs.GetTheseCodes.ToArray());
                    dao.Query.Filters.Add(codeFilter);
                }
            }
            else
            {
                dao.Query.Sorts.Add(new Sort("AccountNumber", true));
                dao.Query.Sorts.Add(new Sort("CostCentreName", true));
                dao.Query.Sorts.Add(new Sort("DepartmentName", true));
            }

            // ProcessLargeDataSet receives the query, the default result-set builder and the
            // requested field names.
            return ProcessLargeDataSet(dataArgs, dao, DefaultCreateResultSet, dataArgs.GetTheseFields);
       }

        /// <summary>
        /// Returns one entry per id, in the order of idList. An id with no posted transaction
        /// leaves a null entry. When an id appears twice, only its first position is filled.
        /// </summary>
        public List<TDTO> GetNLTransactionsByID<TDTO>(List<long> idList, BrowseGetDataArgs dataArgs)
            where TDTO : NLTransactionDTO, new()
        {
            int chunkSize = 100000;
            DbKey filterKey = DbKey.Null;
            TDTO[] sortedResult = null;
            sortedResult=new TDTO[idList.Count ];
            using (var trans = new PersistentNLPostedNominalTrans())
            {

                // The ids are split with Split(2000), and each part is queried with its own IN
                // filter. The filters are cleared for each part so that the previous part's IN and
                // continue filters do not carry over.
                var idLists = idList.Split(2000);
                foreach (var list in idLists)
                {
                    var filter = InFilter.CreateNew("NLPostedNominalTran",
                        Sage.Common.Expressions.InOperator.In, list.Select(x => (object)x).ToArray());
                    // ReadUncommitted lets the read see rows from uncommitted transactions without
                    // waiting on their locks.
                    trans.IsolationLevel = IsolationLevel.ReadUncommitted;

                    trans.Query.Filters.Clear();
                    trans.Query.Filters.Add(filter);

                    var nominalContinueFilter = new Filter("NLNominalAccountDbKey", FilterOperator.GreaterThan, filterKey);
                    trans.Query.Filters.Add(nominalContinueFilter);
                    LargeDataSetEnumerableOperation.Op(trans, nominalContinueFilter, 
                        view => ((PersistentNLPostedNominalTran) view).NLPostedNominalTran,
                        chunkSize, nominalCode =>
                        {
                            var DTO = CreateNLTranFromTranDTO<TDTO>((PersistentNLPostedNominalTran)nominalCode);
                            // Placing each row with IndexOf keeps the input order. For example,
                            // with idList [30, 10, 20], the transaction with id 10 lands at index
                            // 1. IndexOf scans the whole list again for every row.
                            sortedResult[idList.IndexOf(DTO.TransactionID)] = (TDTO)DTO;
                            return null;
                        }).Evaluate();
                }
            }

            return sortedResult.ToList();
        }

        /// <summary>
        /// Reads every posted transaction of one nominal account, selected by its DbKey, in chunks
        /// of 100000, continuing on NLPostedNominalTran.
        /// </summary>
        public List<TDTO> GetNLTransactionsByCode<TDTO>(DbKey nlDBKey, NLTransactionsDataServiceArgs dataArgs)
            where TDTO : NLTransactionDTO, new()
        {
            var result = new List<TDTO>();

            using (var trans = new PersistentNLPostedNominalTrans())
            {
                trans.Query.Filters.Clear();
                trans.Query.Filters.Add(new Filter("NLNominalAccountDbKey", nlDBKey));
                int chunkSize = 100000;

                var filterKey = DbKey.Null;
                var jTypeFilter = new Filter("NLPostedNominalTran", FilterOperator.GreaterThan, filterKey);
                trans.Query.Filters.Add(jTypeFilter);

                LargeDataSetEnumerableOperation.Op(trans, jTypeFilter,
                    pView => ((PersistentNLPostedNominalTran) pView).NLPostedNominalTran, chunkSize,
                        nominalCode =>
                        {
                            var tran = (PersistentNLPostedNominalTran)nominalCode;

                            result.Add((TDTO)CreateNLTranFromTranDTO<TDTO>(tran));
                            return null;
                        }).Evaluate();

                return result;
            }
        }

        /// <summary>
        /// A null transaction gives an empty TDTO. The return type is the base NLTransactionDTO, so
        /// callers cast the result back to TDTO. Source is stored as its string form, and the
        /// posted transaction key is cast to int for TransactionID.
        /// </summary>
        public static NLTransactionDTO CreateNLTranFromTranDTO<TDTO>(PersistentNLPostedNominalTran nlTran)
            where TDTO : NLTransactionDTO, new()
        {
            if (nlTran == null)
                return new TDTO();
            var DTO = new TDTO();
            DTO.Reference = nlTran.InstrumentNo;
            DTO.Narrative = nlTran.Narrative;
            DTO.Source = nlTran.Source.ToString();
            DTO.GoodsValueInBaseCurrency = nlTran.GoodsValueInBaseCurrency;
            DTO.InstrumentDate = nlTran.TransactionDate;
            DTO.TransactionID = (int)nlTran.NLPostedNominalTran;
            return DTO;
        }

        private EnumFilterArg _nominalFilterArg;
        /// <summary>
        /// Builds the LedgerNumberEnum filter argument once per instance and returns that same
        /// object on every later call.
        /// </summary>
        private EnumFilterArg NominalEnumFilter()
        {
            if (_nominalFilterArg == null)
            {
                _nominalFilterArg = new EnumFilterArg
                {
                    Source = typeof(LedgerNumberEnum),
                    EnumType = typeof(LedgerNumberEnum)
                };
            }
            return _nominalFilterArg;
        }

        /// <summary>
        /// Key selector for NominalAccountPostedView rows, keyed by account number.
        /// </summary>
        protected object GetKey1(object view)
        {
            var pView = (NominalAccountPostedView)view;
            return pView.AccountNumber;
        }

        #endregion Methods
    }
}
