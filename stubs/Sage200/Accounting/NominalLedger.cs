// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.NominalLedger - nominal
// accounts, cost centres, departments, posted nominal entries and journals (held, or posted with
// the next journal number and URN).
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions;
using Sage.Accounting.TaxModule;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Accounting
{
    [PersistentObject(TableName = "NLNominalAccount")]
    public partial class PersistentNominalCode : PersistableBusinessObject
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "NLNominalAccountID")]
        [Alias("NLNominalAccountDbKey", "NominalCodeDbKey")]
        public virtual DbKey NLNominalAccount => PrimaryKey.GetDbKey();

        [Alias("AccountNumber", "Code", "NLAccountNumber")]
        public virtual string Reference { get; set; }
        [Alias("AccountName")]
        public virtual string Name { get; set; }
        [Alias("AccountCostCentre", "CostCentre")]
        public virtual string CostCentreCode { get; set; }
        [Alias("AccountDepartment", "Department")]
        public virtual string DepartmentCode { get; set; }
        public virtual NominalLedger.NominalAccountTypeEnum NominalAccountType { get; set; }
        [Alias("AllowJournalsToBePosted")]
        public virtual bool JournalsAllowed { get; set; } = true;
        public virtual string ReportCategoryDescription { get; set; }
        public virtual decimal Balance { get; set; }

        public virtual string Description => Name;
        public virtual string AccountNumber => Reference;
        public virtual string AccountCostCentre => CostCentreCode;
        public virtual string AccountDepartment => DepartmentCode;

        public virtual NominalSpecification NominalSpecification =>
            new NominalSpecification { Reference = Reference, CostCentre = CostCentreCode, Department = DepartmentCode };
    }

    public partial class PersistentNominalCodes : PersistentObjectCollection<PersistentNominalCode>
    {
    }

    /// <summary>A posted nominal entry.</summary>
    [PersistentObject(TableName = "NLPostedNominalTran")]
    public partial class PersistentNLPostedNominalTran : PersistableBusinessObject
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "NLPostedNominalTranID")]
        [Alias("NLPostedNominalTranDbKey")]
        public virtual DbKey NLPostedNominalTran => PrimaryKey.GetDbKey();

        [MetaDataField(ColumnName = "UniqueReferenceNumber")]
        [Alias("URN")]
        public virtual long URN { get; set; }
        [Alias("NLNominalAccountDbKey", "NominalCodeDbKey")]
        public virtual DbKey NLNominalAccountID { get; set; }
        [MetaDataField(ColumnName = "Reference")]
        [Alias("InstrumentNo")]
        public virtual string InstrumentNo { get; set; }
        public virtual string Narrative { get; set; }
        [Alias("InstrumentDate")]
        public virtual DateTime TransactionDate { get; set; }
        public virtual DateTime PostedDate { get; set; }
        public virtual string UserName { get; set; }
        public virtual string Source { get; set; }
        public virtual int EntryType { get; set; }
        public virtual decimal GoodsValueInBaseCurrency { get; set; }
        public virtual string TransactionAnalysisCode { get; set; }
        public virtual string AccountNumber { get; set; }
        public virtual string AccountCostCentre { get; set; }
        public virtual string AccountDepartment { get; set; }
    }

    public partial class PersistentNLPostedNominalTrans : PersistentObjectCollection<PersistentNLPostedNominalTran>
    {
    }
}

namespace Sage.Accounting.NominalLedger
{
    public enum NominalAccountTypeEnum { Financial = 0, NonFinancial = 1, Group = 2 }

    public enum EnumJournalType { Single = 0, jtSingle = 0, Reversing = 1, jtReverse = 1, Recurring = 2, jtRecurring = 2 }

    public partial class NominalCode : PersistentNominalCode
    {
    }

    public partial class NominalCodes : PersistentObjectCollection<NominalCode>
    {
    }

    public partial class NominalCodeFactory : ObjectFactory<NominalCodeFactory, NominalCode>
    {
        /// <summary>The account with the reference, cost centre and department, or null.</summary>
        public virtual NominalCode Fetch(string reference, string costCentre, string department) =>
            NominalCodesFactory.Fetch(new NominalSpecification { Reference = reference, CostCentre = costCentre, Department = department });
    }

    public partial class NominalCodesFactory : CollectionFactory<NominalCodesFactory, NominalCodes>
    {
        /// <summary>The account of the specification, or null.</summary>
        public static NominalCode Fetch(NominalSpecification specification)
        {
            if (specification == null) return null;
            return new NominalCodes().Cast<NominalCode>().FirstOrDefault(n => Same(n.Reference, specification.Reference)
                && Same(n.CostCentreCode, specification.CostCentre) && Same(n.DepartmentCode, specification.Department));
        }

        private static bool Same(string a, string b) => string.Equals((a ?? "").Trim(), (b ?? "").Trim(), StringComparison.OrdinalIgnoreCase);
    }

    /// <summary>The control accounts of the ledgers, by ledger.</summary>
    public partial class ControlNominalCodes
    {
        public NominalCode this[ControlNominalCodeTypeEnum type] =>
            NominalCodesFactory.Fetch(NominalSpecification.ForSetting(type == ControlNominalCodeTypeEnum.SalesLedger ? "DebtorsControlAccount" : "CreditorsControlAccount"));
    }

    public partial class ControlNominalCodesFactory : CollectionFactory<ControlNominalCodesFactory, ControlNominalCodes>
    {
    }

    /// <summary>The nominal ledger module: its settings and posted entries.</summary>
    public partial class NominalModule
    {
        public NominalLedgerSetting Ledger => Settings.Single<NominalLedgerSetting>();
        public PostedNominalAccountEntries PostedEntries => new PostedNominalAccountEntries();
    }

    public partial class NominalModuleFactory : ObjectFactory<NominalModuleFactory, NominalModule>
    {
        public virtual NominalModule Fetch() => new NominalModule();
    }

    [PersistentObject(TableName = "NLSetting")]
    public partial class NominalLedgerSetting : PersistableBusinessObject
    {
        public virtual bool UseAdditionalTransAnalysis { get; set; } = true;
    }

    [PersistentObject(TableName = "SYSCostCentre")]
    public partial class CostCentre : PersistableBusinessObject
    {
        [Alias("CostCentreCode")]
        public virtual string Code { get; set; }
        [Alias("CostCentreName")]
        public virtual string Name { get; set; }
    }

    public partial class CostCentres : PersistentObjectCollection<CostCentre>
    {
    }

    [PersistentObject(TableName = "SYSDepartment")]
    public partial class Department : PersistableBusinessObject
    {
        [Alias("DepartmentCode")]
        public virtual string Code { get; set; }
        [Alias("DepartmentName")]
        public virtual string Name { get; set; }
    }

    public partial class Departments : PersistentObjectCollection<Department>
    {
    }

    /// <summary>A journal: held in the batch table until it is posted.</summary>
    [PersistentObject(TableName = "NLNominalBatchEntry")]
    public partial class PendingNominalBatchEntry : PersistableBusinessObject
    {
        private PendingNominalBatchEntryItems _items;
        private RecurringNominalJournalEntryDates _dates;

        public virtual string BatchTitle { get; set; }
        public virtual string BatchReferenceNo { get; set; }
        public virtual DateTime BatchDate { get; set; } = DateTime.Today;
        public virtual DateTime BatchCreationDate { get; set; } = DateTime.Today;
        public virtual string BatchCreatedBy { get; set; } = Application.ActiveUserName;
        public virtual EnumJournalType JournalType { get; set; }
        public virtual DateTime ReverseDate { get; set; }
        public virtual bool IsHeld { get; set; }

        public virtual string JournalTypeDescription => JournalType.ToString();
        public virtual PendingNominalBatchEntryItems PendingNominalBatchItems => ChildList(ref _items, "NLNominalBatchEntryID");
        public virtual RecurringNominalJournalEntryDates RecurringDates => ChildList(ref _dates, "NLNominalBatchEntryID");

        /// <summary>The instrument the journal was posted as.</summary>
        public virtual NominalJournalInstrument JournalInstrument { get; private set; } = new NominalJournalInstrument();

        /// <summary>Checks that the lines name accounts that take journals and that debits equal credits.</summary>
        protected virtual void Check()
        {
            var items = PendingNominalBatchItems.Cast<PendingNominalBatchEntryItem>().ToList();
            if (items.Count == 0) throw new SageAccountingException("The journal has no lines.");
            foreach (var i in items)
            {
                var code = NominalCodesFactory.Fetch(i.NominalSpecification);
                if (code == null) throw new Ex10437Exception("The nominal account " + i.AccountNumber + " " + i.CostCentre + " " + i.Department + " does not exist.");
                if (!code.JournalsAllowed) throw new Ex10440Exception("Journals cannot be posted to the nominal account " + i.AccountNumber + ".");
            }
            var debit = items.Sum(i => i.DebitAmount);
            var credit = items.Sum(i => i.CreditAmount);
            if (debit != credit) throw new SageAccountingException("The journal does not balance: debits " + debit + ", credits " + credit + ".");
        }

        /// <summary>Keeps the journal as a held journal.</summary>
        public virtual void Hold()
        {
            Check();
            IsHeld = true;
            Update();
        }

        /// <summary>Posts the journal with the next journal number and URN; a held journal is
        /// removed from the held list.</summary>
        public virtual void Post()
        {
            Check();
            var no = DataStore.Next("NominalJournalNo").ToString();
            var urn = DataStore.Next("URN");
            var instrument = new NominalJournalInstrument { InstrumentNo = no, PostedDate = DateTime.Today };
            foreach (PendingNominalBatchEntryItem i in PendingNominalBatchItems)
            {
                var entry = PostedNominalAccountEntry.Post(urn, i.NominalSpecification, i.DebitAmount - i.CreditAmount, no, i.Narrative ?? BatchTitle, BatchDate, "NL", (int)i.TaxType, i.TransactionAnalysisCode);
                instrument.NominalJournalInstrumentItems.Add(new NominalJournalInstrumentItem { InstrumentNo = no, URN = urn, NLPostedNominalTranID = entry.NLPostedNominalTran });
            }
            JournalInstrument = instrument;
            if (IsStored) Delete();
        }
    }

    public partial class PendingNominalBatchEntries : PersistentObjectCollection<PendingNominalBatchEntry>
    {
    }

    public partial class PendingNominalBatchEntryFactory : ObjectFactory<PendingNominalBatchEntryFactory, PendingNominalBatchEntry>
    {
    }

    public partial class PendingNominalBatchEntriesFactory : CollectionFactory<PendingNominalBatchEntriesFactory, PendingNominalBatchEntries>
    {
    }

    [PersistentObject(TableName = "NLNominalBatchEntryItem")]
    public partial class PendingNominalBatchEntryItem : PersistableBusinessObject
    {
        public virtual DbKey NLNominalBatchEntryID { get; set; }
        public virtual string AccountNumber { get; set; }
        public virtual string CostCentre { get; set; }
        public virtual string Department { get; set; }
        public virtual string Narrative { get; set; }
        public virtual decimal DebitAmount { get; set; }
        public virtual decimal CreditAmount { get; set; }
        public virtual string TransactionAnalysisCode { get; set; }
        public virtual TaxTypeEnum TaxType { get; set; }
        public virtual DbKey TaxCodeDbKey { get; set; }
        public virtual bool DoNominalSpecificationValidation { get; set; }

        public virtual TaxCode TaxCode
        {
            get => Link<TaxCode>(TaxCodeDbKey);
            set => TaxCodeDbKey = Key(value);
        }

        public virtual NominalSpecification NominalSpecification
        {
            get => new NominalSpecification { Reference = AccountNumber, CostCentre = CostCentre, Department = Department };
            set
            {
                AccountNumber = value?.Reference;
                CostCentre = value?.CostCentre;
                Department = value?.Department;
            }
        }

        public virtual NominalAccountTypeEnum NominalAccountType => NominalCodesFactory.Fetch(NominalSpecification)?.NominalAccountType ?? NominalAccountTypeEnum.Financial;
    }

    public partial class PendingNominalBatchEntryItems : PersistentObjectCollection<PendingNominalBatchEntryItem>
    {
    }

    [PersistentObject(TableName = "NLRecurringEntryDate")]
    public partial class RecurringNominalJournalEntryDate : PersistableBusinessObject
    {
        public virtual DbKey NLNominalBatchEntryID { get; set; }
        public virtual DateTime RecurringDate { get; set; }
    }

    public partial class RecurringNominalJournalEntryDates : PersistentObjectCollection<RecurringNominalJournalEntryDate>
    {
    }

    /// <summary>A posted journal.</summary>
    public partial class NominalJournalInstrument
    {
        public string InstrumentNo { get; set; }
        public DateTime PostedDate { get; set; }
        public List<NominalJournalInstrumentItem> NominalJournalInstrumentItems { get; } = new List<NominalJournalInstrumentItem>();
    }

    public partial class NominalJournalInstrumentItem
    {
        public string InstrumentNo { get; set; }
        public long URN { get; set; }
        public DbKey NLPostedNominalTranID { get; set; }
    }

    /// <summary>A posted nominal entry, with its account.</summary>
    public partial class PostedNominalAccountEntry : PersistentNLPostedNominalTran
    {
        public virtual DateTime InstrumentDate => TransactionDate;
        public virtual decimal DebitValue => GoodsValueInBaseCurrency > 0 ? GoodsValueInBaseCurrency : 0;
        public virtual decimal CreditValue => GoodsValueInBaseCurrency < 0 ? -GoodsValueInBaseCurrency : 0;
        public virtual NominalCode NominalCode => Link<NominalCode>(NLNominalAccountID);
        public virtual TradeLedger.TransactionDrillDown TransactionDrillDown => new TradeLedger.TransactionDrillDown(URN);

        /// <summary>Posts an amount (debit positive) to the account of the specification.</summary>
        internal static PostedNominalAccountEntry Post(long urn, NominalSpecification spec, decimal amount, string reference, string narrative, DateTime date, string source, int entryType, string analysisCode)
        {
            var code = NominalCodesFactory.Fetch(spec);
            if (code == null) throw new Ex10437Exception("The nominal account " + spec?.Reference + " " + spec?.CostCentre + " " + spec?.Department + " does not exist.");
            var e = new PostedNominalAccountEntry
            {
                URN = urn, NLNominalAccountID = code.NLNominalAccount, InstrumentNo = reference, Narrative = narrative,
                TransactionDate = date, PostedDate = DateTime.Today, UserName = Application.ActiveUserName, Source = source,
                EntryType = entryType, GoodsValueInBaseCurrency = amount, TransactionAnalysisCode = analysisCode,
                AccountNumber = code.Reference, AccountCostCentre = code.CostCentreCode, AccountDepartment = code.DepartmentCode,
            };
            e.Update();
            code.Balance += amount;
            code.Update();
            return e;
        }
    }

    public partial class PostedNominalAccountEntries : PersistentObjectCollection<PostedNominalAccountEntry>
    {
    }

    [PersistentObject(TableName = "NLAnalysisCode")]
    public partial class NominalTransactionAnalysis : PersistableBusinessObject
    {
        public virtual string Code { get; set; }
        public virtual string Description { get; set; }
    }

    public partial class NominalTransactionAnalysisCode : NominalTransactionAnalysis
    {
    }

    public partial class NominalTransactionAnalysisCodes : PersistentObjectCollection<NominalTransactionAnalysisCode>
    {
        /// <summary>The analysis code with the code, or null.</summary>
        public virtual NominalTransactionAnalysisCode GetAnalysisCode(string code) =>
            this.FirstOrDefault(c => string.Equals(c.Code, code, StringComparison.OrdinalIgnoreCase));
    }

    public partial class NominalTransactionAnalysisCodesFactory : CollectionFactory<NominalTransactionAnalysisCodesFactory, NominalTransactionAnalysisCodes>
    {
    }

    public partial class BankSettlementNominalCharge
    {
        public virtual NominalSpecification NominalSpecification { get; set; }
        public virtual decimal Amount { get; set; }
        public virtual string Narrative { get; set; }
    }

    public partial class NominalSettlementJournalInstrumentItem
    {
        public virtual NominalSpecification NominalSpecification { get; set; }
        public virtual decimal GrossAmount { get; set; }
        public virtual string Narrative { get; set; }
        public virtual string InstrumentNo { get; set; }
        public virtual DateTime InstrumentDate { get; set; }
        public virtual string TransactionAnalysisCode { get; set; }
    }
}

namespace Sage.Accounting.NominalLedger.Views
{
    [PersistentObject(TableName = "NLPostedNominalTran")]
    public partial class NominalAccountPostedView : View
    {
        public virtual string AccountNumber { get; set; }
        public virtual string AccountCostCentre { get; set; }
        public virtual string AccountDepartment { get; set; }
    }

    public partial class NominalAccountPostedViews : PersistentObjectCollection<NominalAccountPostedView>
    {
    }
}
