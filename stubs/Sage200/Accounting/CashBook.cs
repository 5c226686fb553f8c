// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.CashBook - bank accounts and
// the cash book receipts and payments, which post the bank and its nominal analysis with the next
// URN.
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions;
using Sage.Accounting.NominalLedger;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TaxModule;
using Sage.Accounting.TradeLedger;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Accounting.CashBook
{
    [PersistentObject(TableName = "CBAccount")]
    public partial class Bank : PersistableBusinessObject
    {
        [Alias("BankReference", "Code")]
        public virtual string Reference { get; set; }
        [Alias("Description")]
        public virtual string Name { get; set; }
        public virtual string BankName { get; set; }
        public virtual string SortCode { get; set; }
        public virtual string BankAccountNumber { get; set; }
        public virtual string BankAccountTypeDescription { get; set; }
        public virtual decimal Balance { get; set; }
        public virtual string NominalAccountNumber { get; set; }
        public virtual string NominalCostCentre { get; set; }
        public virtual string NominalDepartment { get; set; }
        public virtual DbKey CurrencyDbKey { get; set; }

        public virtual Bank BankAccount => this;

        public virtual FinancialCurrency Currency
        {
            get => Link<FinancialCurrency>(CurrencyDbKey) ?? FinancialCurrencyFactory.Factory.GetBaseCurrency();
            set => CurrencyDbKey = Key(value);
        }

        public virtual NominalSpecification NominalSpecification =>
            new NominalSpecification { Reference = NominalAccountNumber, CostCentre = NominalCostCentre, Department = NominalDepartment };
    }

    public partial class Banks : PersistentObjectCollection<Bank>
    {
    }

    public partial class BanksFactory : CollectionFactory<BanksFactory, Banks>
    {
    }

    /// <summary>A cash book entry that posts its items against a nominal account.</summary>
    public abstract partial class NominalSettlementJournalInstrument : PersistableBusinessObject, ProjectCosting.Integration.IProjectAnalysed
    {
        List<ProjectCosting.Integration.PCProjectTradingAnalysisCoordinator> ProjectCosting.Integration.IProjectAnalysed.ProjectCoordinators { get; } = new List<ProjectCosting.Integration.PCProjectTradingAnalysisCoordinator>();

        private NominalSettlementJournalInstrumentItems _items;

        public virtual string InstrumentNo { get; set; }
        public virtual string SecondReferenceNo { get; set; }
        public virtual DateTime InstrumentDate { get; set; } = DateTime.Today;
        public virtual string InstrumentItemNarrative { get; set; }
        public virtual PostingReference PostingReference { get; protected set; }

        public virtual NominalSettlementJournalInstrumentItems NominalSettlementJournalInstrumentItems =>
            _items ?? (_items = new NominalSettlementJournalInstrumentItems());

        public virtual decimal NominalItemsTotal => NominalSettlementJournalInstrumentItems.Sum(i => i.GrossAmount);
    }

    public partial class NominalSettlementJournalInstrumentItems : List<NominalSettlementJournalInstrumentItem>
    {
        public object AddNew()
        {
            var i = new NominalSettlementJournalInstrumentItem();
            Add(i);
            return i;
        }
    }

    /// <summary>A bank receipt or payment analysed to nominal accounts.</summary>
    public abstract partial class BankSettlementJournalInstrument : NominalSettlementJournalInstrument
    {
        private readonly List<BankSettlementNominalCharge> _charges = new List<BankSettlementNominalCharge>();

        public virtual Bank Bank { get; set; }
        public virtual TaxCode TaxCode { get; set; }
        public virtual FinancialCurrency ChequeCurrency { get; set; }
        public virtual decimal ChequeValue { get; set; }
        public virtual decimal ChequeGoodsValue { get; set; }
        public virtual decimal ChequeTaxValue { get; set; }

        public virtual FinancialCurrency BankCurrency => Bank?.Currency;
        public virtual bool IsBankCurrencyTheBaseCurrency => BankCurrency == null || BankCurrency.ThisIsBaseCurrency;
        public virtual decimal BankChequeValue => ChequeValue;
        public virtual CurrencyCoordinator BankChequeToBaseCurrencyRate { get; } = new CurrencyCoordinator();
        public virtual CurrencyCoordinator ChequeToAccountCurrencyRate { get; } = new CurrencyCoordinator();

        /// <summary>The sign of a receipt (+1) or payment (-1) on the bank.</summary>
        internal abstract int BankSign { get; }

        public virtual BankSettlementNominalCharge AddBankCharge()
        {
            var c = new BankSettlementNominalCharge();
            _charges.Add(c);
            return c;
        }

        /// <summary>Posts the bank entry and the nominal items with the next URN.</summary>
        public override void Update()
        {
            if (Bank == null) throw new SageAccountingException("A bank account must be given.");
            if (string.IsNullOrWhiteSpace(InstrumentNo)) InstrumentNo = DataStore.Next("CashBookNo").ToString();
            var urn = DataStore.Next("URN");
            var total = 0m;
            foreach (var i in NominalSettlementJournalInstrumentItems)
            {
                // An item posts its goods (its gross less its tax) to its account.
                PostedNominalAccountEntry.Post(urn, i.NominalSpecification, -BankSign * (i.GrossAmount - i.TaxAmount), InstrumentNo, i.Narrative ?? InstrumentItemNarrative, InstrumentDate, "CB", 0, i.TransactionAnalysisCode);
                total += i.GrossAmount;
            }
            foreach (var i in ((ProjectCosting.Integration.IProjectAnalysed)this).ProjectCoordinators.SelectMany(c => c.ProjectAnalysisItems).Where(i => i.NominalSpecification != null))
            {
                PostedNominalAccountEntry.Post(urn, i.NominalSpecification, -BankSign * i.GoodsValue, InstrumentNo, i.Narrative ?? InstrumentItemNarrative, InstrumentDate, "CB", 0, null);
                total += i.GoodsValue;
            }
            var tax = ChequeTaxValue + NominalSettlementJournalInstrumentItems.Sum(i => i.TaxAmount);
            if (tax != 0)
            {
                PostedNominalAccountEntry.Post(urn, NominalSpecification.ForSetting("TaxControlAccount"), -BankSign * tax, InstrumentNo, "Tax", InstrumentDate, "CB", (int)TaxTypeEnum.Tax, null);
                total += ChequeTaxValue;
            }
            foreach (var c in _charges)
            {
                PostedNominalAccountEntry.Post(urn, c.NominalSpecification, c.Amount, InstrumentNo, c.Narrative, InstrumentDate, "CB", 0, null);
                total -= BankSign * c.Amount;
            }
            PostedNominalAccountEntry.Post(urn, Bank.NominalSpecification, BankSign * total, InstrumentNo, InstrumentItemNarrative ?? Bank.Name, InstrumentDate, "CB", 0, null);
            Bank.Balance += BankSign * total;
            Bank.Update();
            foreach (var c in ((ProjectCosting.Integration.IProjectAnalysed)this).ProjectCoordinators) c.Post(urn);
            PostingReference = new PostingReference(urn);
        }
    }

    public partial class BankReceiptJournalInstrument : BankSettlementJournalInstrument
    {
        internal override int BankSign => 1;
    }

    public partial class BankReceiptJournalInstrumentFactory : ObjectFactory<BankReceiptJournalInstrumentFactory, BankReceiptJournalInstrument>
    {
    }

    public partial class BankPaymentJournalInstrument : BankSettlementJournalInstrument
    {
        internal override int BankSign => -1;
    }

    public partial class BankPaymentJournalInstrumentFactory : ObjectFactory<BankPaymentJournalInstrumentFactory, BankPaymentJournalInstrument>
    {
    }

    public partial class BankTaxReceiptJournalInstrument : BankReceiptJournalInstrument
    {
    }

    public partial class BankTaxReceiptJournalInstrumentFactory : ObjectFactory<BankTaxReceiptJournalInstrumentFactory, BankTaxReceiptJournalInstrument>
    {
    }

    public partial class BankTaxPaymentJournalInstrument : BankPaymentJournalInstrument
    {
    }

    public partial class BankTaxPaymentJournalInstrumentFactory : ObjectFactory<BankTaxPaymentJournalInstrumentFactory, BankTaxPaymentJournalInstrument>
    {
    }

    /// <summary>The cash book settings.</summary>
    [PersistentObject(TableName = "CBSetting")]
    public partial class CashBookModule : PersistableBusinessObject
    {
        public virtual bool Enabled { get; set; } = true;
    }

    public partial class CashBookModuleFactory : ObjectFactory<CashBookModuleFactory, CashBookModule>
    {
        public virtual CashBookModule Fetch() => Settings.Single<CashBookModule>();
    }
}
