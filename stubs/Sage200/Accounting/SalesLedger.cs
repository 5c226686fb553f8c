// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.SalesLedger - customers,
// their posted entries, invoices, credit notes, receipts and allocations.
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.Common;
using Sage.Accounting.PriceBook;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TradeLedger;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Accounting
{
    [PersistentObject(TableName = "SLCustomerAccount")]
    public partial class PersistentCustomer : Trader
    {
        internal override string Kind => "SL";

        [MetaDataField(IsPrimaryKey = true, ColumnName = "SLCustomerAccountID")]
        [Alias("CustomerDbKey", "SLCustomerID")]
        public virtual DbKey SLCustomerAccount => PrimaryKey.GetDbKey();

        [Alias("CustomerAccountNumber", "AccountReference", "AccountNumber")]
        public override string Reference { get => base.Reference; set => base.Reference = value; }
    }
}

namespace Sage.Accounting.SalesLedger
{
    public partial class Customer : PersistentCustomer
    {
        private PersistentObjectCollection<CustomerDocumentType> _invoiceDoc, _creditDoc;

        public virtual string DUNSCode { get; set; }
        public virtual decimal LineDiscountPercent { get; set; }
        public virtual decimal InvoiceDiscountPercent { get; set; }
        public virtual bool UseTaxCodeAsDefault { get; set; }
        public virtual EnumHeadOfficeStatus OfficeType { get; set; }
        public virtual DbKey HeadOfficeDbKey { get; set; }
        [Alias("PriceBandID")]
        public virtual DbKey PriceBandDbKey { get; set; }
        [Alias("CustomerDiscountGroupID", "CustomerDiscountGroup")]
        public virtual DbKey CustomerDiscountGroupDbKey { get; set; }
        public virtual DbKey OrderValueDiscountDbKey { get; set; }
        public virtual DbKey FinanceChargeDbKey { get; set; }
        public virtual bool UseConsolidatedBilling { get; set; }
        public virtual bool ProduceStatementsForCustomer { get; set; } = true;
        public virtual StatementLayoutTypeEnum StatementLayoutType { get; set; }

        public virtual bool IsHeadOfficeWithBranches => OfficeType == EnumHeadOfficeStatus.HeadOfficeWithSameACsAsBranches;
        public virtual Customer HeadOfficeTrader
        {
            get => Link<Customer>(HeadOfficeDbKey);
            set => HeadOfficeDbKey = Key(value);
        }
        public virtual SalesLedger SalesLedger => SalesLedgerFactory.Factory.Fetch();

        /// <summary>The account settings (price band, discount group, currency) of the customer.</summary>
        public virtual Customer CustomerAccount => this;
        public virtual Customer CustomerDocumentTerms => this;
        public virtual Customer CustomerStatementSettings => this;

        public virtual CustomerDocumentType InvoiceDocument => OneChild(ref _invoiceDoc, ChildKey, "Kind", "SLInvoice");
        public virtual CustomerDocumentType CreditNoteDocument => OneChild(ref _creditDoc, ChildKey, "Kind", "SLCreditNote");

        public virtual PriceBand PriceBand
        {
            get => Link<PriceBand>(PriceBandDbKey);
            set => PriceBandDbKey = Key(value);
        }

        public virtual DbKey PriceBandID
        {
            get => PriceBandDbKey;
            set => PriceBandDbKey = value;
        }
        public virtual DbKey CustomerDiscountGroupID => CustomerDiscountGroupDbKey;

        public virtual FinanceCharge FinanceCharge
        {
            get => Link<FinanceCharge>(FinanceChargeDbKey) ?? DummyFinanceChargeFactory.Factory.CreateNew();
            set => FinanceChargeDbKey = Key(value);
        }

        public virtual TraderContacts Contacts => TraderContacts;
        /// <summary>
        /// Every read gives a new, empty collection in this stub, so attachments added through it
        /// do not stay with the customer, while in Sage 200 the property holds the customer's saved
        /// attachments.
        /// </summary>
        public virtual CustomerAttachments Attachments => new CustomerAttachments();
    }

    public partial class CustomerDocumentType : TraderDocumentType
    {
    }

    public partial class CustomerAttachment : PersistableBusinessObject
    {
        public virtual string FriendlyName { get; set; }
    }

    public partial class CustomerAttachments : PersistentObjectCollection<CustomerAttachment>
    {
    }

    public partial class Customers : PersistentObjectCollection<Customer>
    {
    }

    public partial class CustomerFactory : ObjectFactory<CustomerFactory, Customer>
    {
        /// <summary>The customer with the account reference, or null.</summary>
        public virtual Customer Fetch(string reference)
        {
            var c = new Customers();
            c.Query.Filters.Add(new Filter("Reference", reference));
            return c.First;
        }
    }

    public partial class CustomersFactory : CollectionFactory<CustomersFactory, Customers>
    {
        public virtual Customers FetchHeadOffices()
        {
            var c = new Customers();
            c.Query.Filters.Add(new Filter("OfficeType", EnumHeadOfficeStatus.HeadOfficeWithSameACsAsBranches));
            return c;
        }
    }

    public partial class CustomerContact : TraderContact
    {
    }

    public partial class CustomerContactFactory : ObjectFactory<CustomerContactFactory, CustomerContact>
    {
    }

    [PersistentObject(TableName = "SLFinanceCharge")]
    public partial class FinanceCharge : PersistableBusinessObject
    {
        public virtual string Code { get; set; }
        public virtual string Description { get; set; }
        public virtual decimal FinanceChargePercent { get; set; }
    }

    public partial class FinanceCharges : PersistentObjectCollection<FinanceCharge>
    {
    }

    public partial class FinanceChargesFactory : CollectionFactory<FinanceChargesFactory, FinanceCharges>
    {
    }

    public partial class DummyFinanceCharge : FinanceCharge
    {
    }

    public partial class DummyFinanceChargeFactory : ObjectFactory<DummyFinanceChargeFactory, DummyFinanceCharge>
    {
    }

    [PersistentObject(TableName = "SLPostedCustomerTran")]
    public partial class PostedSalesAccountEntry : PostedTradingAccountEntry
    {
        public override Trader Trader => Link<Customer>(TraderID);
        public virtual Customer Customer => (Customer)Trader;
    }

    public partial class PostedSalesAccountEntries : PostedTradingAccountEntries
    {
        public override PersistentObject Owner
        {
            get => Query.Owner ?? (Query.Owner = new PostedSalesAccountEntry());
            set => Query.Owner = value;
        }
    }

    public partial class PostedSLEntriesFactory : CollectionFactory<PostedSLEntriesFactory, PostedSalesAccountEntries>
    {
    }

    public partial class PostedSLEntryFactory : ObjectFactory<PostedSLEntryFactory, PostedSalesAccountEntry>
    {
    }

    public partial class PostedSalesAccountEntriesFactory : CollectionFactory<PostedSalesAccountEntriesFactory, PostedSalesAccountEntries>
    {
    }

    [PersistentObject(TableName = "SLPostedCustomerTran")]
    public partial class SalesAllocationEntryView : TradingAllocationEntryView
    {
        public virtual DbKey SLPostedCustomerTranID => PrimaryKey.GetDbKey();
    }

    public partial class SalesAllocationEntryViews : TradingAllocationEntryViews
    {
        public override PersistentObject Owner
        {
            get => Query.Owner ?? (Query.Owner = new SalesAllocationEntryView());
            set => Query.Owner = value;
        }
    }

    public partial class SalesAllocationAdjustment : TradingAllocationAdjustment
    {
        public virtual Customer Customer
        {
            get => (Customer)Trader;
            set => Trader = value;
        }

        protected override TradingAllocationEntryViews NewEntries() => new SalesAllocationEntryViews();
        public virtual TradingAllocationEntryViews SalesCreditEntries => CreditEntries;
        public virtual TradingAllocationEntryViews SalesDebitEntries => DebitEntries;
    }

    public partial class SalesAllocationAdjustmentFactory : ObjectFactory<SalesAllocationAdjustmentFactory, SalesAllocationAdjustment>
    {
    }

    /// <summary>A sales ledger instrument posts to the customer's account.</summary>
    public abstract partial class SalesNotificationInstrument : TradingNotificationInstrument
    {
        public virtual Customer Customer
        {
            get => (Customer)Trader;
            set => Trader = value;
        }

        internal override TradingAccountEntry NewEntry() => new PostedSalesAccountEntry();
        internal override string ControlAccountSetting => "DebtorsControlAccount";
    }

    public partial class SalesInvoiceInstrument : SalesNotificationInstrument
    {
        internal override TradingAccountEntryTypeEnum EntryType => TradingAccountEntryTypeEnum.Invoice;
        internal override int AccountSign => 1;
    }

    public partial class SalesInvoiceInstrumentFactory : ObjectFactory<SalesInvoiceInstrumentFactory, SalesInvoiceInstrument>
    {
    }

    public partial class SalesCreditNoteInstrument : SalesNotificationInstrument
    {
        internal override TradingAccountEntryTypeEnum EntryType => TradingAccountEntryTypeEnum.CreditNote;
        internal override int AccountSign => -1;
    }

    public partial class SalesCreditNoteInstrumentFactory : ObjectFactory<SalesCreditNoteInstrumentFactory, SalesCreditNoteInstrument>
    {
    }

    public partial class SalesBankReceiptInstrument : TradingBankInstrument
    {
        public virtual Customer Customer
        {
            get => (Customer)Trader;
            set => Trader = value;
        }

        internal override TradingAccountEntryTypeEnum EntryType => TradingAccountEntryTypeEnum.EntryTypeCashReceived;
        internal override int AccountSign => -1;
        internal override TradingAccountEntry NewEntry() => new PostedSalesAccountEntry();
        internal override string ControlAccountSetting => "DebtorsControlAccount";
    }

    public partial class SalesBankReceiptInstrumentFactory : ObjectFactory<SalesBankReceiptInstrumentFactory, SalesBankReceiptInstrument>
    {
    }

    /// <summary>The sales ledger settings.</summary>
    [PersistentObject(TableName = "SLSetting")]
    public partial class SalesLedger : TradeLedger.TradeLedger
    {
    }

    public partial class SalesLedgerFactory : ObjectFactory<SalesLedgerFactory, SalesLedger>
    {
        /// <summary>The company's sales ledger settings.</summary>
        public virtual SalesLedger Fetch() => Settings.Single<SalesLedger>();
    }

    public partial class SalesModule
    {
        public TradeLedger.TradeLedger Ledger => SalesLedgerFactory.Factory.Fetch();
    }

    public partial class SalesModuleFactory : ObjectFactory<SalesModuleFactory, SalesModule>
    {
        public virtual SalesModule Fetch() => new SalesModule();
    }
}

namespace Sage.Accounting
{
    /// <summary>The default contacts of customers, with their telephone and e-mail.</summary>
    [PersistentObject(TableName = "TraderContact")]
    public partial class PersistentSLCustomerContactDefaultsVw : View
    {
        [Alias("SLCustomerContact")]
        public virtual DbKey SLCustomerContact => PrimaryKey.GetDbKey();
        [MetaDataField(ColumnName = "TraderID")]
        public virtual DbKey SLCustomerAccount { get; set; }
        public virtual string Kind { get; set; }
        [MetaDataField(ColumnName = "IsDefaultContact")]
        public virtual bool IsDefaultRole { get; set; }

        private TraderContact ContactRecord => ObjectStoreEngine.Get<TraderContact>(SLCustomerContact);
        public virtual string Contact => ContactRecord?.ContactName;
        public virtual string DefaultTelephone => ContactRecord?.DefaultTelephone.Value;
        public virtual string DefaultEmail => ContactRecord?.DefaultEmail.Value;
    }

    public partial class PersistentSLCustomerContactDefaultsVws : PersistentObjectCollection<PersistentSLCustomerContactDefaultsVw>
    {
        public PersistentSLCustomerContactDefaultsVws() { Query.Filters.Add(new Filter("Kind", "SL")); }
    }
}
