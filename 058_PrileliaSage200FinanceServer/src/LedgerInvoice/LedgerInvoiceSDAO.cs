/*
 * Reads posted trade-ledger entries for one trader account and maps them into ledger DTOs. A
 * subclass supplies the purchase or sales specifics through abstract factories, column names and
 * hooks. The list path resolves the trader by reference, builds a filtered and sorted query from
 * the caller's open-only and item-type flags, and converts each entry through PopulateLedger while
 * honouring cancellation and reporting progress. The single-entry path looks up an entry by URN
 * and can add nominal, tax and project analysis lines through PopulateDetails. Two existence
 * checks match trader, date, reference and entry type to detect duplicates. The control nominal
 * account used to filter analysis lines is read through the company-level cache.
 */
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting;
using Sage.Accounting.Common;
using Sage.Accounting.NominalLedger;
using Sage.Accounting.ProjectCosting;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TaxModule.Views;
using Sage.Accounting.TradeLedger;
using Sage.Common.Collections.Generic;
using Sage.Common.Data;
using Sage.Common.Data.SqlClient;
using Sage.Common.DataAccess;
using Sage.Common.Expressions;
using Sage.ObjectStore;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Sage200.Finance.Server.LedgerInvoice
{
    using Trader = Sage.Accounting.TradeLedger.Trader;

    /// <summary>
    /// Base for the purchase and sales ledger readers: subclasses provide the entry collections,
    /// the trader lookup, the DTO types and the control code, while the query and mapping logic
    /// lives here.
    /// </summary>
    public abstract class LedgerInvoiceSDAO : SageDAOBase, ILedgerInvoiceSDAO
    {
        #region Fields

        /// <summary>
        /// Used only to cache the control nominal account reference when analysis lines are
        /// requested without the control account.
        /// </summary>
        private readonly ICacheManager _cacheManager;

        #endregion

        #region Constructors
        protected LedgerInvoiceSDAO(IDAOServiceAggregate daoServiceAggregate, ICacheManager cacheManager) : base(daoServiceAggregate)
        {

            this._cacheManager = cacheManager;
        }
        #endregion
        #region Abstract properties

        /// <summary>
        /// Called once per query, so each method gets its own collection, which it disposes in its
        /// using block.
        /// </summary>
        protected abstract Func<PostedTradingAccountEntries> PostedAccountEntriesFactory { get; }
        /// <summary>
        /// Produces an empty single entry that GetSageTransaction fills by primary key.
        /// </summary>
        protected abstract Func<PostedTradingAccountEntry> PostedAccountEntryFactory { get; }
        /// <summary>
        /// Name of the entry column that holds the trader's key; every trader-scoped filter here
        /// uses it.
        /// </summary>
        protected abstract string AccountIDName { get; }
        /// <summary>
        /// Chooses which control nominal account PopulateDetails skips, and forms part of the cache
        /// key for it.
        /// </summary>
        protected abstract ControlNominalCodeTypeEnum ControlNominalCodeType { get; }

        #endregion

        #region Abstract methods

        /// <summary>
        /// May return null, in which case the public GetTransactions reports the trader as not
        /// found; the caller disposes the returned trader.
        /// </summary>
        protected abstract Trader GetTrader(string reference);
        /// <summary>
        /// A null result makes PopulateDetails add no project lines.
        /// </summary>
        protected abstract PCCostRevenueTransactionViews GetProjectAnalysisDetails(PostedTradingAccountEntry postedEntry);
        /// <summary>
        /// Creates the concrete DTO when PopulateLedger is not given one to fill.
        /// </summary>
        protected abstract LedgerDTO GetLedgerDTO();
        /// <summary>
        /// Runs last in PopulateLedger, so it can read or overwrite any base field already set.
        /// </summary>
        protected abstract void PopulateExtraLedgerValues(PostedTradingAccountEntry entry, LedgerDTO ledgerDTO);
        protected abstract LedgerDetailDTO GetLedgerDetailDTO();
        #endregion


        #region Interface implementations

        /// <summary>
        /// Optional and set from outside; the sales subclass checks it for null before copying
        /// custom fields.
        /// </summary>
        public Prilelia.Sage200.Server.Types.Interfaces.ICustomFieldsSupport CustomFieldsSupport { get; set; }

        /// <summary>
        /// Entry point for the account enquiry: it checks the argument type and the reference,
        /// resolves the trader, and passes on only the trader's database key. Each failure is
        /// raised as a plain Exception with a message.
        /// </summary>
        public List<LedgerDTO> GetTransactions(Prilelia.DTO.Base.Models.TaskServiceArgs dataArgs)
        {
            var args = dataArgs as AccountItemsGetDataArgs;
            if (args == null)
            {
                throw new Exception("GetTransactions must be called with AccountItemsGetDataArgs");
            }
            if (string.IsNullOrEmpty(args.Account))
            {
                throw new Exception("Reference required.");
            }
            // The trader is needed only for its key, so it is disposed as soon as the key has been
            // taken.
            using (Trader trader = GetTrader(args.Account))
            {
                if (trader == null)
                {
                    throw new Exception("Trader " + args.Account + " not found");
                }
                return this.GetTransactions(trader.PrimaryKey.GetDbKey(), dataArgs as AccountItemsGetDataArgs);
            }
        }

        private List<LedgerDTO> GetTransactions(DbKey traderKey, AccountItemsGetDataArgs dataArgs)
        {
            int lineOfWorkCounter = 0; // do the most basic work counter here and we can increase this count as work is done
            if (String.IsNullOrEmpty(((long)traderKey).ToString()))
            {
                throw new Exception("Trader Key required.");
            }
            // The result list holds only DTOs, so the entry collection can be disposed on return.
            using (PostedTradingAccountEntries transactions = InternalGetTransactions(traderKey, dataArgs))
            {
                var returnTransactions = new List<LedgerDTO>();

                foreach (PostedTradingAccountEntry trans in transactions)
                {
                    // Checked before each record; on cancellation the records already mapped are
                    // returned with WasCancelled set, and no exception is thrown.
                    if (dataArgs.Token.IsCancellationRequested)
                    {
                        dataArgs.WasCancelled = true;
                        break;
                    }
                    // Progress is reported every 5 records
                    lineOfWorkCounter++;
                    // The counter is incremented before the test, so with 12 records the messages
                    // "5 records read" and "10 records read" are sent and the last two records
                    // produce none.
                    if (lineOfWorkCounter % 5 == 0)
                    {
                        dataArgs.ProgressAction?.Invoke(string.Format("{0} records read", lineOfWorkCounter));
                    }
                    // Passing null makes PopulateLedger create a fresh DTO of the subclass's type
                    // for each entry.
                    returnTransactions.Add(this.PopulateLedger(trans, null));
                }
                return returnTransactions;
            }
        }

        /// <summary>
        /// Builds the query without running it; the caller enumerates the collection and owns and
        /// disposes it.
        /// </summary>
        private PostedTradingAccountEntries InternalGetTransactions(DbKey traderKey, AccountItemsGetDataArgs dataArgs)
        {
            PostedTradingAccountEntries transactions = PostedAccountEntriesFactory();
            // traderKey is the value for the subclass's account-ID column, which restricts the
            // results to that trader.
            transactions.Query.Filters.Add(new Filter(AccountIDName, traderKey));
            // The unbound value names the allocated-value column, so entries whose gross value
            // equals their allocated value are dropped. This is the same comparison PopulateLedger
            // uses for IsFullyAllocated.
            if (dataArgs.OpenOnly)
            {
                transactions.Query.Filters.Add(new Filter
                {
                    Name = "DocumentGrossValue",
                    FilterOperator = Sage.Common.Data.FilterOperator.NotEqual,
                    Value = "DocumentAllocatedValue",
                    BoundParameter = false
                });
            }

            // Each entry type is included if its item-type flag is set or its side flag is set.
            // Credits adds Invoice, FinanceCharge and JournalCredit; Debits adds Payment,
            // CreditNote and JournalDebit. For example, ItemTypes holding only ItemTypeTypeInvoice
            // together with Debits gives Invoice, Payment, CreditNote and JournalDebit. Each type
            // is added at most once because each check runs once.
            List<object> itemType = new List<object>(); // need something to pass in the inFilter, so assemble a list of items

            // Logic to turn flags into an inFilter
            // if any of the flags are set for items or credits
            if (dataArgs.ItemTypes.HasFlag(TradingItemTypeEnum.ItemTypeTypeInvoice) ||
                dataArgs.CreateOrDebits.HasFlag(CreditsOrDebitsEnum.Credits))
            {
                // then add the "Invoice" item to the list
                itemType.Add(TradingAccountEntryTypeEnum.Invoice);
            }
            // Same again for the remaining flags
            if (dataArgs.ItemTypes.HasFlag(TradingItemTypeEnum.ItemTypeTypePurchasePaymentSalesReceipt) ||
                dataArgs.CreateOrDebits.HasFlag(CreditsOrDebitsEnum.Debits))
            {
                itemType.Add(TradingAccountEntryTypeEnum.Payment);
            }

            if (dataArgs.ItemTypes.HasFlag(TradingItemTypeEnum.ItemTypeTypeCreditNote) ||
                dataArgs.CreateOrDebits.HasFlag(CreditsOrDebitsEnum.Debits))
            {
                itemType.Add(TradingAccountEntryTypeEnum.CreditNote);
            }

            if (dataArgs.ItemTypes.HasFlag(TradingItemTypeEnum.FinanceCharges) ||
                dataArgs.CreateOrDebits.HasFlag(CreditsOrDebitsEnum.Credits))
            {
                itemType.Add(TradingAccountEntryTypeEnum.FinanceCharge);
            }

            if (dataArgs.ItemTypes.HasFlag(TradingItemTypeEnum.JournalIns) ||
                dataArgs.CreateOrDebits.HasFlag(CreditsOrDebitsEnum.Debits))
            {
                itemType.Add(TradingAccountEntryTypeEnum.JournalDebit);
            }

            if (dataArgs.ItemTypes.HasFlag(TradingItemTypeEnum.JournalOuts) ||
                dataArgs.CreateOrDebits.HasFlag(CreditsOrDebitsEnum.Credits))
            {
                itemType.Add(TradingAccountEntryTypeEnum.JournalCredit);
            }

            // The collected types become a single IN condition on EntryType, combined with the
            // trader and open-only filters already added.
            InFilter filter = Sage.ObjectStore.InFilter.CreateNew("EntryType", Sage.Common.Expressions.InOperator.In, itemType.ToArray());
            transactions.Query.Filters.Add(filter);
            // Results are ordered on the document date, and the returned list keeps that order.
            transactions.Query.Sorts.Add(new Sort("InstrumentDate", false));
            return transactions;
        }

        /// <summary>
        /// Looks up the control account in the company-level cache under "LedgerControlAccount"
        /// followed by the control code type name, for example "LedgerControlAccountSalesLedger".
        /// The parameterless overload supplies the value.
        /// </summary>
        private string GetControlAccount(ICacheManager cacheManager) => (string)cacheManager.GetCacheItem(CacheLevel.CompanyLevel, "LedgerControlAccount" + ControlNominalCodeType.ToString(),
                    _ =>
                        GetControlAccount());
        /// <summary>
        /// Reads the nominal reference configured for this ledger's control code.
        /// </summary>
        private string GetControlAccount() => ControlNominalCodesFactory.Factory.CreateNew()[ControlNominalCodeType].NominalSpecification.Reference;

        /// <summary>
        /// Maps an invoice document type onto the stored entry type used in the duplicate checks.
        /// Any other document type throws, so callers must pass only Invoice or CreditNote.
        /// </summary>
        private static int GetEntryType(InvoiceDocumentTypeEnum documentTypeAsEnum)
        {
            switch (documentTypeAsEnum)
            {
                case InvoiceDocumentTypeEnum.Invoice:
                    return (int)TradingAccountEntryTypeEnum.Invoice;
                case InvoiceDocumentTypeEnum.CreditNote:
                    return (int)TradingAccountEntryTypeEnum.CreditNote;
                default:
                    throw new Exception($"Invalid InvoiceDocumentTypeEnum {documentTypeAsEnum}");
            }
        }
        /// <summary>
        /// Returns null when no entry has the URN. The header is always mapped. Analysis lines are
        /// added only when getNominalAnalysis is not None, and WithoutControlAccount drops the
        /// control-account lines and all tax lines.
        /// </summary>
        public LedgerDTO GetTransaction(long urn, GetTransactionNominalAnalysisEnum getNominalAnalysis)
        {

            using (PostedTradingAccountEntries transactions = PostedAccountEntriesFactory())
            {
                // URN filter; the first matching entry is treated as the transaction.
                transactions.Query.Filters.Add(new Filter("URN", urn));
                TradingAccountEntry first = transactions.First;
                if (first == null)
                {
                    return null;
                }
                // The collection is typed on the base entry class, so this cast is needed to reach
                // the posted-entry members that PopulateLedger reads.
                PostedTradingAccountEntry postedEntry = (PostedTradingAccountEntry)first;
                LedgerDTO ledgerDto = this.PopulateLedger(postedEntry, null);
                if (getNominalAnalysis != GetTransactionNominalAnalysisEnum.None)
                {
                    this.PopulateDetails((PostedTradingAccountEntry)transactions.First, ledgerDto, this.GetProjectAnalysisDetails((PostedTradingAccountEntry)transactions.First), getNominalAnalysis == GetTransactionNominalAnalysisEnum.WithoutControlAccount);
                }
                return ledgerDto;
            }
        }

        /// <summary>
        /// Reads one entry directly by its database key rather than by URN. The entry is returned
        /// undisposed, so disposing it is left to the caller.
        /// </summary>
        public TradingAccountEntry GetSageTransaction(long dbKeyVal)
        {
            PostedTradingAccountEntry transaction = this.PostedAccountEntryFactory();
            transaction.PrimaryKey.Value = dbKeyVal;
            transaction.Read();
            return transaction;
        }

        /// <summary>
        /// Duplicate check on the primary reference. It returns true when this trader already has
        /// an entry of the same type with the same InstrumentNo and exactly the same
        /// InstrumentDate. GetEntryType runs first, so an unsupported document type throws before
        /// any query.
        /// </summary>
        public bool IsTransactionExists(DbKey traderKey, string reference, DateTime transactionDate, InvoiceDocumentTypeEnum documentTypeAsEnum)
        {
            var entryType = GetEntryType(documentTypeAsEnum);
            using (PostedTradingAccountEntries transactions = PostedAccountEntriesFactory())
            {
                transactions.Query.Filters.Add(new Filter(AccountIDName, traderKey));
                transactions.Query.Filters.Add(new Filter("InstrumentDate", transactionDate));
                transactions.Query.Filters.Add(new Filter("InstrumentNo", reference));
                transactions.Query.Filters.Add(new Filter("EntryType", FilterOperator.Equal, entryType));
                transactions.Find();
                return !transactions.IsEmpty;
            }
        }

        /// <summary>
        /// Same check as IsTransactionExists, except that the reference is matched against
        /// SecondReferenceNo instead of InstrumentNo.
        /// </summary>
        public bool IsSecondTransactionExists(DbKey traderKey, string reference, DateTime transactionDate, InvoiceDocumentTypeEnum documentTypeAsEnum)
        {
            var entryType = GetEntryType(documentTypeAsEnum);
            using (PostedTradingAccountEntries transactions = PostedAccountEntriesFactory())
            {
                transactions.Query.Filters.Add(new Filter(AccountIDName, traderKey));
                transactions.Query.Filters.Add(new Filter("InstrumentDate", transactionDate));
                transactions.Query.Filters.Add(new Filter("SecondReferenceNo", reference));
                transactions.Query.Filters.Add(new Filter("EntryType", FilterOperator.Equal, entryType));
                transactions.Find();
                return !transactions.IsEmpty;
            }
        }

        /// <summary>
        /// Fills the header fields of a DTO from one posted entry. Pass null to get a new subclass
        /// DTO, or pass an existing DTO to have these fields overwritten. Trader name, reference
        /// and currency come from the entry's Trader.
        /// </summary>
        public LedgerDTO PopulateLedger(PostedTradingAccountEntry entry, LedgerDTO ledgerDTO)
        {
            if (ledgerDTO == null)
            {
                ledgerDTO = GetLedgerDTO();
            }

            ledgerDTO.AccountReference = entry.Trader.Reference;
            ledgerDTO.AccountCurrency = entry.Trader.TradingAccount.Currency.Name;
            ledgerDTO.Name = entry.Trader.Name;
            ledgerDTO.ShortName = entry.Trader.ShortName;
            ledgerDTO.DiscountValue = entry.DocumentDiscountValue;
            ledgerDTO.Discount = entry.DocumentDiscountValue.ToString();
            ledgerDTO.DiscountDays = entry.DiscountDays;
            ledgerDTO.DueDate = entry.DueDate;
            ledgerDTO.InvoiceDate = entry.InstrumentDate;
            ledgerDTO.GrossValue = entry.DocumentGrossValue;
            ledgerDTO.Reference = entry.InstrumentNo;
            ledgerDTO.SecondReference = entry.SecondReferenceNo;
            ledgerDTO.AllocatedValue = entry.DocumentAllocatedValue;
            ledgerDTO.TaxValue = entry.DocumentTaxValue;
            ledgerDTO.GoodsValue = entry.DocumentNetValue;
            ledgerDTO.URN = entry.URN;
            ledgerDTO.ExchangeRate = entry.DocumentToBaseCurrencyRate;
            // The tax and nominal analysis totals take the document tax and net values; they are
            // not summed from analysis lines.
            ledgerDTO.TaxAnalysisTotal = entry.DocumentTaxValue;
            ledgerDTO.NominalAnalysisTotal = entry.DocumentNetValue;
            ledgerDTO.SageDBKey = (long)entry.PrimaryKey.GetDbKey();
            // Finds the description of the entry's type among the TradingAccountEntryTypeEnum
            // items returned by Utility.GetEnumData.
            var documentTypeString = Utility.GetEnumData(new EnumFilterArg(typeof(TradingAccountEntryTypeEnum)) { EnumType = typeof(TradingAccountEntryTypeEnum) }).FirstOrDefault((EnumItemDTO x) => x.EnumValue == (int)entry.EntryType).Description;
            // Only the "Credit Note" description is rewritten, to "CreditNote"; every other
            // description is used as returned.
            ledgerDTO.DocumentType = documentTypeString == "Credit Note" ? "CreditNote" : documentTypeString;
            // The cast goes by numeric value, so a correct document type depends on the two enums
            // sharing values.
            ledgerDTO.DocumentTypeAsEnum = (InvoiceDocumentTypeEnum)entry.EntryType;
            // For example, gross 120.00 with 120.00 allocated gives true, and 120.00 with 50.00
            // allocated gives false.
            ledgerDTO.IsFullyAllocated = ledgerDTO.GrossValue == ledgerDTO.AllocatedValue;
            PopulateExtraLedgerValues(entry, ledgerDTO);
            return ledgerDTO;
        }
        /// <summary>
        /// Appends analysis lines to ledgerDTO.Children in three groups: nominal entries, then tax
        /// entries, then project costing lines. When excludeControl is set, nominal lines on the
        /// control account and all tax lines are left out.
        /// </summary>
        protected internal void PopulateDetails(PostedTradingAccountEntry entry, LedgerDTO ledgerDTO, PCCostRevenueTransactionViews postedEntries, bool excludeControl)
        {
            LedgerDetailDTO detail;
            foreach (NominalAccountEntryView nominalEntry in entry.TransactionDrillDown.NominalEntries)
            {
                if (excludeControl)
                {
                    // Fetched through the company-level cache for each nominal line that is
                    // compared.
                    string controlAccount = GetControlAccount(_cacheManager);
                    if (nominalEntry.AccountNumber == controlAccount)
                    {
                        continue;
                    }
                }
                detail = GetLedgerDetailDTO();
                detail.NominalAccountDTO.AccountReference = nominalEntry.AccountNumber;
                detail.NominalAccountDTO.CostCentre = nominalEntry.AccountCostCentre;
                detail.NominalAccountDTO.Department = nominalEntry.AccountDepartment;
                detail.NominalAccountDTO.Name = nominalEntry.AccountName;
                detail.Narrative = nominalEntry.Narrative;
                // Nominal amounts are taken in base currency.
                detail.Amount = nominalEntry.GoodsValueInBaseCurrency;
                ledgerDTO.Children.Add(detail);
            }
            if (!excludeControl)
            {
                foreach (TaxAccountEntryView taxEntry in entry.TradingTransactionDrillDown.TaxEntries)
                {
                    detail = GetLedgerDetailDTO();
                    // Convert.ToInt16 throws if the code cannot be converted to a 16-bit value.
                    detail.TaxCodeShort = Convert.ToInt16(taxEntry.Code);
                    detail.TaxCode = taxEntry.Name;
                    detail.TaxRate = taxEntry.TaxRate.ToString();
                    detail.TaxValue = taxEntry.TaxAmount;
                    detail.Amount = taxEntry.TaxAmount;
                    ledgerDTO.Children.Add(detail);
                }
            }

            // Project lines are added whenever the subclass returned views, whatever the value of
            // excludeControl.
            if (postedEntries != null)
            {
                foreach (PCCostRevenueTransactionView cp in postedEntries)
                {
                    detail = GetLedgerDetailDTO();
                    detail.ProjectAccountingDTO.ProjectCode = cp.ProjectCode;
                    detail.ProjectAccountingDTO.ProjectCodeTitle = cp.ParentProjectItemTitle;
                    // Fetches the project item record for each line to get its code.
                    PCProjectItem projItem = PCProjectItemFactory.Factory.Fetch(cp.ProjectItem);
                    detail.ProjectAccountingDTO.ProjectItem = projItem.Code;
                    detail.NominalAccountDTO.AccountReference = cp.NominalAccountNumber;
                    detail.NominalAccountDTO.CostCentre = cp.NominalCostCentre;
                    detail.NominalAccountDTO.Description = cp.NominalDepartment;
                    detail.Narrative = cp.Narrative;
                    detail.Amount = cp.ActualGoodsAmount;
                    detail.TaxCode = cp.TaxCode;
                    detail.TaxValue = cp.TaxAmountInBaseCurrency;
                    detail.DiscountValue = cp.DiscountAmountInBaseCurrency;
                    ledgerDTO.Children.Add(detail);
                }
            }
        }

        #endregion
    }
}
