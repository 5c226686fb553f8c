// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.PurchaseLedger - suppliers,
// their posted entries, invoices, credit notes, payments and allocations.
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.TradeLedger;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Accounting
{
    [PersistentObject(TableName = "PLSupplierAccount")]
    public partial class PersistentSupplier : Trader
    {
        internal override string Kind => "PL";

        [MetaDataField(IsPrimaryKey = true, ColumnName = "PLSupplierAccountID")]
        [Alias("SupplierDbKey", "PLSupplierID")]
        public virtual DbKey PLSupplierAccount => PrimaryKey.GetDbKey();

        [Alias("SupplierAccountNumber", "AccountReference", "AccountNumber")]
        public override string Reference { get => base.Reference; set => base.Reference = value; }
    }
}

namespace Sage.Accounting.PurchaseLedger
{
    public partial class Supplier : PersistentSupplier
    {
        private PersistentObjectCollection<SupplierBank> _bank;

        public virtual DbKey FactorHouseDbKey { get; set; }
        public virtual DbKey PaymentGroupDbKey { get; set; }

        public virtual Supplier SupplierAccount => this;
        public virtual SupplierBank PrimaryBank => OneChild(ref _bank, ChildKey);

        public virtual FactorHouse FactorHouse
        {
            get => Link<FactorHouse>(FactorHouseDbKey) ?? new FactorHouse();
            set => FactorHouseDbKey = Key(value);
        }

        /// <summary>The supplier's payment group settings.</summary>
        public virtual Supplier SupplierPaymentGroup => this;

        public virtual PaymentGroup PaymentGroup
        {
            get => Link<PaymentGroup>(PaymentGroupDbKey) ?? new PaymentGroup();
            set => PaymentGroupDbKey = Key(value);
        }

        public virtual bool IsElectronicPaymentGroup => PaymentGroup?.IsElectronic ?? false;

        public virtual SupplierAttachments Attachments => new SupplierAttachments();
    }

    public partial class SupplierBank : PersistableBusinessObject
    {
        public virtual DbKey TraderID { get; set; }
        public virtual string BankAccountName { get; set; }
        public virtual string BankAccountReference { get; set; }
        public virtual string BankSortCode { get; set; }
        public virtual string NonUKSortCode { get; set; }
        public virtual string BACSReference { get; set; }
        public virtual string BICNumber { get; set; }
        public virtual string IBANNumber { get; set; }
        public virtual string RollNumber { get; set; }
        public virtual string AdditionalReference { get; set; }
        public virtual string PaymentReference { get; set; }
    }

    [PersistentObject(TableName = "PLFactorHouse")]
    public partial class FactorHouse : PersistableBusinessObject
    {
        public virtual string Name { get; set; }
        public virtual string TheirReference { get; set; }
        public virtual string Telephone { get; set; }
        public virtual string PostCode { get; set; }
    }

    public partial class FactorHouses : PersistentObjectCollection<FactorHouse>
    {
    }

    public partial class FactorHouseFactory : ObjectFactory<FactorHouseFactory, FactorHouse>
    {
    }

    public partial class FactorHousesFactory : CollectionFactory<FactorHousesFactory, FactorHouses>
    {
    }

    [PersistentObject(TableName = "PLPaymentGroup")]
    public partial class PaymentGroup : PersistableBusinessObject
    {
        public virtual int Code { get; set; }
        public virtual string Description { get; set; }
        public virtual bool IsElectronic { get; set; }
        public virtual int PaymentType { get; set; }
        public virtual bool SummarisePayments { get; set; }
    }

    public partial class PaymentGroups : PersistentObjectCollection<PaymentGroup>
    {
    }

    public partial class PaymentGroupsFactory : CollectionFactory<PaymentGroupsFactory, PaymentGroups>
    {
    }

    public partial class SupplierAttachment : PersistableBusinessObject
    {
        public virtual string FriendlyName { get; set; }
    }

    public partial class SupplierAttachments : PersistentObjectCollection<SupplierAttachment>
    {
    }

    public partial class Suppliers : PersistentObjectCollection<Supplier>
    {
    }

    public partial class SupplierFactory : ObjectFactory<SupplierFactory, Supplier>
    {
        /// <summary>The supplier with the account reference, or null.</summary>
        public virtual Supplier Fetch(string reference)
        {
            var c = new Suppliers();
            c.Query.Filters.Add(new Filter("Reference", reference));
            return c.First;
        }
    }

    public partial class SuppliersFactory : CollectionFactory<SuppliersFactory, Suppliers>
    {
    }

    public partial class SupplierContact : TraderContact
    {
    }

    [PersistentObject(TableName = "PLPostedSupplierTran")]
    public partial class PostedPurchaseAccountEntry : PostedTradingAccountEntry
    {
        public override Trader Trader => Link<Supplier>(TraderID);
        public virtual Supplier Supplier => (Supplier)Trader;
    }

    public partial class PostedPurchaseAccountEntries : PostedTradingAccountEntries
    {
        public override PersistentObject Owner
        {
            get => Query.Owner ?? (Query.Owner = new PostedPurchaseAccountEntry());
            set => Query.Owner = value;
        }
    }

    public partial class PostedPLEntriesFactory : CollectionFactory<PostedPLEntriesFactory, PostedPurchaseAccountEntries>
    {
    }

    public partial class PostedPLEntryFactory : ObjectFactory<PostedPLEntryFactory, PostedPurchaseAccountEntry>
    {
    }

    public partial class PostedPurchaseAccountEntriesFactory : CollectionFactory<PostedPurchaseAccountEntriesFactory, PostedPurchaseAccountEntries>
    {
    }

    [PersistentObject(TableName = "PLPostedSupplierTran")]
    public partial class PurchaseAllocationEntryView : TradingAllocationEntryView
    {
        public virtual DbKey PLPostedSupplierTranID => PrimaryKey.GetDbKey();
        public virtual bool IsVATAdjustmentDocumentExpected { get; set; }
    }

    public partial class PurchaseAllocationEntryViews : TradingAllocationEntryViews
    {
        public override PersistentObject Owner
        {
            get => Query.Owner ?? (Query.Owner = new PurchaseAllocationEntryView());
            set => Query.Owner = value;
        }
    }

    public partial class PurchaseAllocationAdjustment : TradingAllocationAdjustment
    {
        public virtual Supplier Supplier
        {
            get => (Supplier)Trader;
            set => Trader = value;
        }

        protected override TradingAllocationEntryViews NewEntries() => new PurchaseAllocationEntryViews();
        public virtual TradingAllocationEntryViews PurchaseCreditEntries => CreditEntries;
        public virtual TradingAllocationEntryViews PurchaseDebitEntries => DebitEntries;
    }

    public partial class PurchaseAllocationAdjustmentFactory : ObjectFactory<PurchaseAllocationAdjustmentFactory, PurchaseAllocationAdjustment>
    {
    }

    /// <summary>A purchase ledger instrument posts to the supplier's account.</summary>
    public abstract partial class PurchaseNotificationInstrument : TradingNotificationInstrument
    {
        public virtual Supplier Supplier
        {
            get => (Supplier)Trader;
            set => Trader = value;
        }

        public virtual AuthorisationTypeEnum Authorised { get; set; } = AuthorisationTypeEnum.AutoAuthorised;
        public virtual bool UnderLimit => true;

        internal override TradingAccountEntry NewEntry() => new PostedPurchaseAccountEntry();
        internal override string ControlAccountSetting => "CreditorsControlAccount";
    }

    public partial class PurchaseInvoiceInstrument : PurchaseNotificationInstrument
    {
        internal override TradingAccountEntryTypeEnum EntryType => TradingAccountEntryTypeEnum.Invoice;
        internal override int AccountSign => -1;
    }

    public partial class PurchaseInvoiceInstrumentFactory : ObjectFactory<PurchaseInvoiceInstrumentFactory, PurchaseInvoiceInstrument>
    {
    }

    public partial class PurchaseCreditNoteInstrument : PurchaseNotificationInstrument
    {
        internal override TradingAccountEntryTypeEnum EntryType => TradingAccountEntryTypeEnum.CreditNote;
        internal override int AccountSign => 1;
    }

    public partial class PurchaseCreditNoteInstrumentFactory : ObjectFactory<PurchaseCreditNoteInstrumentFactory, PurchaseCreditNoteInstrument>
    {
    }

    public partial class PurchaseBankPaymentInstrument : TradingBankInstrument
    {
        public virtual Supplier Supplier
        {
            get => (Supplier)Trader;
            set => Trader = value;
        }

        internal override TradingAccountEntryTypeEnum EntryType => TradingAccountEntryTypeEnum.EntryTypeCashReceived;
        internal override int AccountSign => 1;
        internal override TradingAccountEntry NewEntry() => new PostedPurchaseAccountEntry();
        internal override string ControlAccountSetting => "CreditorsControlAccount";
    }

    /// <summary>The purchase ledger settings.</summary>
    [PersistentObject(TableName = "PLSetting")]
    public partial class PurchaseLedger : TradeLedger.TradeLedger
    {
    }

    public partial class PurchaseLedgerFactory : ObjectFactory<PurchaseLedgerFactory, PurchaseLedger>
    {
        public virtual PurchaseLedger Fetch() => Settings.Single<PurchaseLedger>();
    }

    public partial class PurchaseModule
    {
        public TradeLedger.TradeLedger Ledger => PurchaseLedgerFactory.Factory.Fetch();
    }

    public partial class PurchaseModuleFactory : ObjectFactory<PurchaseModuleFactory, PurchaseModule>
    {
        public virtual PurchaseModule Fetch() => new PurchaseModule();
    }
}
