// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.TradeLedger - what customers
// and suppliers share: the trader account, its address, credit details and contacts; posted
// account entries; invoices, credit notes, receipts and payments (which post entries with the
// next URN); and allocations between entries.
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TaxModule;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Accounting.TradeLedger
{
    /// <summary>The account part of a trader: currency, credit limit and balance.</summary>
    public partial class TradingAccount : PersistableBusinessObject
    {
        public virtual decimal Balance { get; set; }
        public virtual decimal CreditLimit { get; set; }
        public virtual EnumTradingAccountType TradingAccountType { get; set; }
        public virtual bool IsCurrencyEditable() => IsNew;
        public virtual int ExchangeRateType { get; set; }
        [Alias("SYSCurrencyID", "CurrencyID")]
        public virtual DbKey CurrencyDbKey { get; set; }

        public virtual FinancialCurrency Currency
        {
            get => Link<FinancialCurrency>(CurrencyDbKey) ?? FinancialCurrencyFactory.Factory.GetBaseCurrency();
            set => CurrencyDbKey = Key(value);
        }
    }

    public enum SEntryType { SalesInvoice = 1, SednaReceipt = 3, SednaNonSignificantPayment = 11 }
    public enum PurchaseLedgerBatchType { NominalLine = 0, ItemLine = 1 }

    /// <summary>A customer or supplier account.</summary>
    public abstract partial class Trader : TradingAccount, IAnalysisCodedEntity
    {
        private PersistentObjectCollection<TraderAddress> _address;
        private PersistentObjectCollection<TraderCreditInfo> _credit;
        private TraderContacts _contacts;
        private SYSMemoNotes _memos;

        /// <summary>The column a child row of this trader holds its key in, and the kind of trader
        /// it belongs to.</summary>
        internal const string ChildKey = "TraderID";
        internal abstract string Kind { get; }

        public virtual string Reference { get; set; }
        public virtual string Name { get; set; }
        public virtual string ShortName { get; set; }
        public virtual bool OnHold { get; set; }
        public virtual string TaxRegistrationCode { get; set; }
        public virtual string MainTelephoneCountryCode { get; set; }
        public virtual string MainTelephoneAreaCode { get; set; }
        public virtual string MainTelephoneSubscriberNumber { get; set; }
        public virtual string MainFaxCountryCode { get; set; }
        public virtual string MainFaxAreaCode { get; set; }
        public virtual string MainFaxSubscriberNumber { get; set; }
        public virtual string MainWebSite { get; set; }
        public virtual string OrderPriority { get; set; }
        public virtual short PaymentTermsDays { get; set; }
        public virtual TraderPaymentDueFromEnum PaymentTermsBasis { get; set; }
        public virtual short EarlySettlementDiscountDays { get; set; }
        public virtual decimal EarlySettlementDiscountPercent { get; set; }
        public virtual short MonthsToKeepTransactions { get; set; }
        public virtual string DefaultNominalAccountNumber { get; set; }
        public virtual string DefaultNominalCostCentre { get; set; }
        public virtual string DefaultNominalDepartment { get; set; }
        [Alias("SYSAccountStatusID", "SYSAccountStatusDbKey")]
        public virtual int AccountStatus { get; set; }
        public virtual DbKey CountryCodeDbKey { get; set; }
        public virtual DbKey DefaultTaxCodeDbKey { get; set; }
        public virtual string AnalysisCode1 { get; set; }
        public virtual string AnalysisCode2 { get; set; }
        public virtual string AnalysisCode3 { get; set; }
        public virtual string AnalysisCode4 { get; set; }
        public virtual string AnalysisCode5 { get; set; }
        public virtual string AnalysisCode6 { get; set; }
        public virtual string AnalysisCode7 { get; set; }
        public virtual string AnalysisCode8 { get; set; }
        public virtual string AnalysisCode9 { get; set; }
        public virtual string AnalysisCode10 { get; set; }
        public virtual string AnalysisCode11 { get; set; }
        public virtual string AnalysisCode12 { get; set; }
        public virtual string AnalysisCode13 { get; set; }
        public virtual string AnalysisCode14 { get; set; }
        public virtual string AnalysisCode15 { get; set; }
        public virtual string AnalysisCode16 { get; set; }
        public virtual string AnalysisCode17 { get; set; }
        public virtual string AnalysisCode18 { get; set; }
        public virtual string AnalysisCode19 { get; set; }
        public virtual string AnalysisCode20 { get; set; }
        public virtual bool SpareBool1 { get; set; }
        public virtual bool SpareBool2 { get; set; }
        public virtual bool SpareBool3 { get; set; }
        public virtual DateTime SpareDate1 { get; set; }
        public virtual DateTime SpareDate2 { get; set; }
        public virtual DateTime SpareDate3 { get; set; }
        public virtual decimal SpareNumber1 { get; set; }
        public virtual decimal SpareNumber2 { get; set; }
        public virtual decimal SpareNumber3 { get; set; }
        public virtual string SpareText1 { get; set; }
        public virtual string SpareText2 { get; set; }
        public virtual string SpareText3 { get; set; }

        public virtual bool InactiveAccount
        {
            get => AccountStatus == 1;
            set => AccountStatus = value ? 1 : 0;
        }

        public virtual CountryCode CountryCode
        {
            get => Link<CountryCode>(CountryCodeDbKey);
            set => CountryCodeDbKey = Key(value);
        }

        public virtual TaxCode DefaultTaxCode
        {
            get => Link<TaxCode>(DefaultTaxCodeDbKey);
            set => DefaultTaxCodeDbKey = Key(value);
        }

        /// <summary>The default nominal account, cost centre and department as one specification.</summary>
        public virtual NominalSpecification DefaultNominalCode
        {
            get => new NominalSpecification { Reference = DefaultNominalAccountNumber, CostCentre = DefaultNominalCostCentre, Department = DefaultNominalDepartment };
            set
            {
                DefaultNominalAccountNumber = value?.Reference;
                DefaultNominalCostCentre = value?.CostCentre;
                DefaultNominalDepartment = value?.Department;
            }
        }

        public virtual TradingAccount TradingAccount => this;
        public virtual DbKey TradingAccountID => PrimaryKey.GetDbKey();
        public virtual TraderAddress MainAddress => OneChild(ref _address, ChildKey, "Kind", Kind);
        public virtual TraderCreditInfo CreditInfo => OneChild(ref _credit, ChildKey, "Kind", Kind);
        public virtual TraderContacts TraderContacts => ChildList(ref _contacts, ChildKey, "Kind", Kind);
        public virtual SYSMemoNotes Memos => ChildList(ref _memos, "ParentID", "Kind", Kind);

        /// <summary>The analysis code mappings of the trader's class.</summary>
        public virtual AnalysisCodeMappingCollection AnalysisCodeMappings =>
            AnalysisCodeMappingCollectionFactory.Factory.FetchForEntityInput(GetType().FullName);

        public virtual bool SetAnalysisValueByPropertyName(string propertyName, string value) => AnalysisCoding.Set(this, propertyName, value);
        public virtual string GetAnalysisValueByPropertyName(string propertyName) => AnalysisCoding.Get(this, propertyName);
        public virtual void ValidateAnalysisCodeValue(string propertyName) => AnalysisCoding.Validate(this, propertyName);
        public virtual void ValidateAllAnalysisCodeValues() => AnalysisCoding.ValidateAll(this);

        /// <summary>The trader's contacts that hold a role.</summary>
        public static TraderContacts GetContacts(TraderContacts contacts, SYSTraderContactRole role)
        {
            var result = new TraderContacts();
            foreach (TraderContact c in contacts)
                if (c.TraderContactRoles.Cast<TraderContactRole>().Any(r => r.ContactRole?.IsSameObject(role) == true)) result.Add(c);
            return result;
        }

        /// <summary>Makes the contact the preferred one for the role.</summary>
        public virtual bool SetPreferredContact(TraderContact contact, SYSTraderContactRole role)
        {
            SetPreferredContact(TraderContacts, contact, role);
            return true;
        }

        public static void SetPreferredContact(TraderContacts contacts, TraderContact contact, SYSTraderContactRole role)
        {
            foreach (TraderContact c in contacts)
                foreach (TraderContactRole r in c.TraderContactRoles)
                    if (r.ContactRole?.IsSameObject(role) == true) r.IsPreferredContact = c.IsSameObject(contact);
        }

        public virtual void SetDefaultContact(TraderContact contact)
        {
            foreach (TraderContact c in TraderContacts) c.IsDefaultContact = c.IsSameObject(contact);
        }

        /// <summary>Throws when the account cannot be deleted (it has posted entries).</summary>
        public virtual void ValidateDelete()
        {
            if (Balance != 0) throw new Ex10003Exception("The account " + Reference + " has a balance and cannot be deleted.");
        }

        protected internal override void OnSaving()
        {
            if (string.IsNullOrWhiteSpace(Reference)) throw new Ex10484Exception("An account reference is required.");
            base.OnSaving();
        }

        protected internal override void OnDeleting() => ValidateDelete();
    }

    public partial class TraderAddress : Address
    {
        public virtual DbKey TraderID { get; set; }
        public virtual string Kind { get; set; }
        public virtual string AddressLine1 { get; set; }
        public virtual string AddressLine2 { get; set; }
        public virtual string AddressLine3 { get; set; }
        public virtual string AddressLine4 { get; set; }
        public virtual string City { get; set; }
        public virtual string County { get; set; }
        public virtual string PostCode { get; set; }
        public virtual string Country { get; set; }
        public virtual string ContactName { get; set; }
        public virtual DbKey CountryCodeDbKey { get; set; }

        public virtual CountryCode AddressCountryCode
        {
            get => Link<CountryCode>(CountryCodeDbKey);
            set => CountryCodeDbKey = Key(value);
        }

        public virtual CountryCode CountryCode
        {
            get => AddressCountryCode;
            set => AddressCountryCode = value;
        }
    }

    public partial class TraderCreditInfo : PersistableBusinessObject
    {
        public virtual DbKey TraderID { get; set; }
        public virtual string Kind { get; set; }
        public virtual DateTime AccountOpened { get; set; }
        public virtual DateTime ApplicationDate { get; set; }
        public virtual DateTime DateReceived { get; set; }
        public virtual DateTime LastCreditReview { get; set; }
        public virtual DateTime NextCreditReview { get; set; }
        public virtual string CreditReference { get; set; }
        public virtual bool TermsAgreed { get; set; }
        public virtual string TradingTerms { get; set; }
        /// <summary>The text of the credit memo note, as stored.</summary>
        public virtual string CreditMemoNoteText { get; set; }

        /// <summary>The credit memo note; null when none was written.</summary>
        public virtual TraderCreditMemoNote TraderCreditMemoNote =>
            CreditMemoNoteText == null ? null : new TraderCreditMemoNote { Note = CreditMemoNoteText };
        public virtual DbKey SYSCreditBureauDbKey { get; set; }
        public virtual DbKey SYSCreditPositionDbKey { get; set; }

        public virtual SYSCreditBureau SYSCreditBureau
        {
            get => Link<SYSCreditBureau>(SYSCreditBureauDbKey);
            set => SYSCreditBureauDbKey = Key(value);
        }

        public virtual SYSCreditPosition SYSCreditPosition
        {
            get => Link<SYSCreditPosition>(SYSCreditPositionDbKey);
            set => SYSCreditPositionDbKey = Key(value);
        }

        public virtual void SetTraderCreditMemoNote(string note) => CreditMemoNoteText = note;
        public virtual void SetTraderCreditMemoNote(string note, string userName) => CreditMemoNoteText = note;
    }

    /// <summary>A trader's credit memo note.</summary>
    public partial class TraderCreditMemoNote
    {
        public virtual string Note { get; set; }
    }

    /// <summary>The values of one kind (telephones, e-mails ...) of a contact; the first is the default.</summary>
    public partial class TraderContactValueList : List<TraderContactValue>
    {
        public TraderContactValueList(IEnumerable<TraderContactValue> values) : base(values) { }

        public TraderContactValue First => Count == 0 ? null : this[0];
    }

    /// <summary>A document type of a trader (invoice, credit note ...) and its layout.</summary>
    public partial class TraderDocumentType : PersistableBusinessObject
    {
        public virtual DbKey TraderID { get; set; }
        public virtual string Kind { get; set; }
        public virtual int DocumentType { get; set; }
        public virtual DbKey SYSDocumentLayoutVersionID { get; set; }
    }

    [PersistentObject(TableName = "TraderContact")]
    public partial class TraderContact : PersistableBusinessObject
    {
        private TraderContactRoles _roles;
        private TraderContactValues _values;

        public virtual DbKey TraderID { get; set; }
        public virtual string Kind { get; set; }
        public virtual string FirstName { get; set; }
        public virtual string MiddleName { get; set; }
        public virtual string LastName { get; set; }
        public virtual bool IsDefaultContact { get; set; }
        public virtual DbKey SalutationDbKey { get; set; }

        public virtual string ContactName => string.Join(" ", new[] { FirstName, MiddleName, LastName }.Where(x => !string.IsNullOrWhiteSpace(x)));

        public virtual Salutation Salutation
        {
            get => Link<Salutation>(SalutationDbKey) ?? new Salutation();
            set => SalutationDbKey = Key(value);
        }

        public virtual TraderContactRoles TraderContactRoles => ChildList(ref _roles, "TraderContactID");
        public virtual TraderContactRoles ContactRoles => TraderContactRoles;
        internal TraderContactValues Values => ChildList(ref _values, "TraderContactID");

        private TraderContactValue Value(string kind)
        {
            var v = Values.Cast<TraderContactValue>().FirstOrDefault(x => x.ValueType == kind);
            if (v == null) { v = new TraderContactValue { ValueType = kind }; Values.Add(v); }
            return v;
        }

        public virtual TraderContactValue DefaultEmail => Value("Email");
        public virtual TraderContactValue DefaultFax => Value("Fax");
        public virtual TraderContactValue DefaultMobile => Value("Mobile");
        public virtual TraderContactValue DefaultTelephone => Value("Telephone");
        public virtual TraderContactValue DefaultWebsite => Value("Website");
        /// <summary>
        /// In this stub each of these lists holds exactly one value, the default of its kind, which
        /// is created if missing. A Sage 200 contact, by contrast, can hold several e-mail
        /// addresses, fax numbers, mobiles, telephones and websites.
        /// </summary>
        public virtual IList<TraderContactValue> Emails => new[] { DefaultEmail };
        public virtual IList<TraderContactValue> Faxes => new[] { DefaultFax };
        public virtual IList<TraderContactValue> Mobiles => new[] { DefaultMobile };
        public virtual TraderContactValueList Telephones => new TraderContactValueList(new[] { DefaultTelephone });
        public virtual IList<TraderContactValue> Websites => new[] { DefaultWebsite };

        public virtual bool IsSameObject(TraderContact other) => ReferenceEquals(this, other) || (other != null && IsStored && Key(this) == Key(other));
    }

    public partial class TraderContacts : PersistentObjectCollection<TraderContact>
    {
    }

    public partial class TraderContactValue : PersistableBusinessObject
    {
        public virtual DbKey TraderContactID { get; set; }
        public virtual string ValueType { get; set; }
        public virtual string Value { get; set; }
        public virtual string ValueCountryCode { get; set; }
        public virtual string ValueAreaCode { get; set; }
        public virtual string ValueSubscriberNumber { get; set; }
    }

    public partial class TraderContactValues : PersistentObjectCollection<TraderContactValue>
    {
    }

    public partial class TraderContactRole : PersistableBusinessObject
    {
        public virtual DbKey TraderContactID { get; set; }
        public virtual DbKey SYSTraderContactRoleDbKey { get; set; }
        public virtual bool IsPreferredContact { get; set; }

        public virtual SYSTraderContactRole ContactRole
        {
            get => Link<SYSTraderContactRole>(SYSTraderContactRoleDbKey);
            set => SYSTraderContactRoleDbKey = Key(value);
        }

        public virtual TraderContact Contact => Link<TraderContact>(TraderContactID);
        public virtual string RoleName => ContactRole?.Name;

        public virtual bool IsSameObject(TraderContactRole other) => ReferenceEquals(this, other) || (other != null && SYSTraderContactRoleDbKey == other.SYSTraderContactRoleDbKey);
    }

    public partial class TraderContactRoles : PersistentObjectCollection<TraderContactRole>
    {
        /// <summary>Gives the contact the role, as its preferred contact if asked.</summary>
        public virtual TraderContactRole AddNew(TraderContact contact, SYSTraderContactRole role, bool preferred)
        {
            var r = new TraderContactRole { ContactRole = role, IsPreferredContact = preferred };
            Add(r);
            return r;
        }
    }

    /// <summary>The base of the ledgers' settings objects.</summary>
    public partial class TradeLedger : PersistableBusinessObject
    {
        public virtual bool GenerateAccountReference { get; set; }
        public virtual bool AllowAdditionalTransAnalysis { get; set; }
        public virtual PurchaseLedger.PaymentGroups PaymentGroups => new PurchaseLedger.PaymentGroups();
    }

    /// <summary>An entry posted to a customer or supplier account.</summary>
    public partial class TradingAccountEntry : PersistableBusinessObject
    {
        [Alias("UniqueReferenceNumber")]
        public virtual long URN { get; set; }
        [Alias("CustomerDbKey", "SupplierDbKey", "SLCustomerAccountID", "PLSupplierAccountID")]
        public virtual DbKey TraderID { get; set; }
        public virtual string InstrumentNo { get; set; }
        [Alias("SecondReference")]
        public virtual string SecondReferenceNo { get; set; }
        public virtual DateTime InstrumentDate { get; set; }
        public virtual DateTime DueDate { get; set; }
        public virtual DateTime DiscountDueDate { get; set; }
        public virtual short DiscountDays { get; set; }
        public virtual TradingAccountEntryTypeEnum EntryType { get; set; }
        public virtual decimal DocumentNetValue { get; set; }
        public virtual decimal DocumentTaxValue { get; set; }
        public virtual decimal DocumentGrossValue { get; set; }
        public virtual decimal DocumentDiscountValue { get; set; }
        public virtual decimal DocumentTaxDiscountValue { get; set; }
        public virtual decimal DocumentAllocatedValue { get; set; }
        public virtual decimal DocumentOutstandingValue { get; set; }
        public virtual decimal DocumentToBaseCurrencyRate { get; set; } = 1m;
        public virtual bool IsQueried { get; set; }
        public virtual string UserName { get; set; }
        public virtual DateTime PostedDate { get; set; }

        public virtual string EntryTypeString => EntryType.ToString();
        public virtual string Queried => IsQueried ? "Yes" : "No";
    }

    /// <summary>A posted customer or supplier entry with its nominal and tax analysis.</summary>
    [PersistentObject(TableName = "PostedTradingAccountEntry")]
    public partial class PostedTradingAccountEntry : TradingAccountEntry
    {
        /// <summary>The account the entry was posted to.</summary>
        public virtual Trader Trader => null;

        public virtual TransactionDrillDown TransactionDrillDown => new TransactionDrillDown(URN, true);
        public virtual TransactionDrillDown TradingTransactionDrillDown => TransactionDrillDown;
    }

    public partial class PostedTradingAccountEntries : PersistentObjectCollection<PostedTradingAccountEntry>
    {
    }

    /// <summary>The nominal and tax entries posted with one URN; for an account entry, its
    /// document's analysis as posted.</summary>
    public partial class TransactionDrillDown
    {
        private readonly long _urn;
        private readonly bool _document;
        internal TransactionDrillDown(long urn, bool document = false) { _urn = urn; _document = document; }

        /// <summary>The nominal entries posted with the URN.</summary>
        public PersistentObjectCollection<TaxModule.Views.NominalAccountEntryView> NominalEntries
        {
            get
            {
                var c = new PersistentObjectCollection<TaxModule.Views.NominalAccountEntryView>();
                if (_document) c.Owner = new PostedNominalAnalysisView();
                c.Query.Filters.Add(new Filter("URN", _urn));
                return c;
            }
        }

        /// <summary>The tax entries posted with the URN.</summary>
        public PersistentObjectCollection<TaxModule.Views.TaxAccountEntryView> TaxEntries
        {
            get
            {
                var c = new PersistentObjectCollection<TaxModule.Views.TaxAccountEntryView>();
                if (_document) c.Owner = new PostedTaxAnalysisView();
                c.Query.Filters.Add(new Filter("URN", _urn));
                c.Query.Filters.Add(new Filter("EntryType", (int)TaxTypeEnum.Tax));
                return c;
            }
        }
    }

    /// <summary>A view of an account entry that can be allocated.</summary>
    [PersistentObject(TableName = "PostedTradingAccountEntry")]
    public partial class TradingAllocationEntryView : TradingAccountEntry
    {
        [MetaDataField(IsTransient = true)]
        public virtual decimal AllocateThisTime { get; set; }

        public virtual decimal? AbsoluteDocumentGrossValue => Math.Abs(DocumentGrossValue);
        public virtual decimal AbsoluteDocumentDiscountValue => Math.Abs(DocumentDiscountValue);
        public virtual AllocateThisTimeHelper AllocateThisTimeHelper => new AllocateThisTimeHelper(this);

        /// <summary>Whether the entry can take an allocation; the reason is given when not.</summary>
        public virtual bool AskCanEntryBeAllocated(string reason) => !IsQueried && DocumentOutstandingValue != 0;
    }

    public partial class AllocateThisTimeHelper
    {
        internal AllocateThisTimeHelper(TradingAllocationEntryView entry) { Entry = entry; }
        public TradingAllocationEntryView Entry { get; }
        public object AllocationHandler { get; set; }
        public int DocumentStatus => Entry.DocumentOutstandingValue == 0 ? 2 : Entry.DocumentAllocatedValue != 0 ? 1 : 0;
    }

    public partial class TradingAllocationEntryViews : PersistentObjectCollection<TradingAllocationEntryView>
    {
    }

    /// <summary>Allocates credit entries against debit entries of one account.</summary>
    public partial class TradingAllocationAdjustment : PersistableBusinessObject
    {
        private TradingAllocationEntryViews _credits, _debits;

        public virtual Trader Trader { get; set; }
        public virtual DateTime AllocationDate { get; set; } = DateTime.Today;
        public event Sage.Common.DataAccess.WarningEventHandler Warnings;

        /// <summary>The account's entries that can take an allocation.</summary>
        protected virtual TradingAllocationEntryViews NewEntries() => new TradingAllocationEntryViews();

        private TradingAllocationEntryViews Entries(bool credit)
        {
            var c = NewEntries();
            c.Query.Filters.Add(new Filter("TraderID", Key(Trader)));
            c.Query.Filters.Add(new Filter("DocumentOutstandingValue", credit ? FilterOperator.LessThan : FilterOperator.GreaterThan, 0));
            return c;
        }

        public virtual TradingAllocationEntryViews CreditEntries => _credits ?? (_credits = Entries(true));
        public virtual TradingAllocationEntryViews DebitEntries => _debits ?? (_debits = Entries(false));

        public virtual decimal DebitAllocateThisTimeTotal => DebitEntries.Cast<TradingAllocationEntryView>().Sum(e => e.AllocateThisTime);
        public virtual decimal BaseCreditAllocateThisTimeTotal => CreditEntries.Cast<TradingAllocationEntryView>().Sum(e => e.AllocateThisTime);

        public virtual TradingAllocationAdjustmentHelper TradingAllocationAdjustmentHelper => new TradingAllocationAdjustmentHelper(this);

        public virtual void ResetCreditAllocationHandler(TradingAllocationEntryViews entries) { }
        public virtual void ResetDebitAllocationHandler(TradingAllocationEntryViews entries) { }

        /// <summary>Checks that the amounts to allocate balance and fit the entries.</summary>
        public virtual void Validate()
        {
            if (Trader == null) throw new SageAccountingException("No account has been given for the allocation.");
            foreach (var e in CreditEntries.Cast<TradingAllocationEntryView>().Concat(DebitEntries.Cast<TradingAllocationEntryView>()))
                if (Math.Abs(e.AllocateThisTime) > Math.Abs(e.DocumentOutstandingValue))
                    throw new SageAccountingException("The amount to allocate to " + e.InstrumentNo + " is more than is outstanding.");
        }

        /// <summary>
        /// The body is empty in this stub, so nothing is worked out. In Sage 200, allocating
        /// entries at different exchange rates gives rise to an exchange discrepancy.
        /// </summary>
        public virtual void CalculateDiscrepancy() { }

        /// <summary>
        /// The body is empty in this stub, so no discount document is created during allocation and
        /// the allocation posts no settlement discount.
        /// </summary>
        public virtual void GenerateDiscountInstrument() { }

        /// <summary>Applies the amounts to allocate to the entries' outstanding values.</summary>
        public virtual void Allocate()
        {
            Validate();
            var debit = DebitAllocateThisTimeTotal;
            var credit = BaseCreditAllocateThisTimeTotal;
            if (Math.Abs(debit) != Math.Abs(credit))
                throw new SageAccountingException("The credits allocated (" + Math.Abs(credit) + ") do not balance the debits allocated (" + Math.Abs(debit) + ").");
            var id = Sage.ObjectStore.DataStore.Next("AllocationID");
            foreach (var e in CreditEntries.Cast<TradingAllocationEntryView>().Concat(DebitEntries.Cast<TradingAllocationEntryView>()).Where(x => x.AllocateThisTime != 0))
            {
                var amount = e.DocumentOutstandingValue < 0 ? -Math.Abs(e.AllocateThisTime) : Math.Abs(e.AllocateThisTime);
                e.DocumentAllocatedValue += Math.Abs(amount);
                e.DocumentOutstandingValue -= amount;
                e.AllocateThisTime = 0;
                e.Update();
                new TradingAllocation { AllocationID = id, EntryID = Key(e), Amount = amount, AllocationDate = AllocationDate, Table = e.Meta.Table }.Update();
            }
            _credits = _debits = null;
        }

        public override void Update() => Allocate();
    }

    /// <summary>A record of an amount allocated to an entry.</summary>
    public partial class TradingAllocation : PersistableBusinessObject
    {
        public virtual long AllocationID { get; set; }
        public virtual DbKey EntryID { get; set; }
        public virtual string Table { get; set; }
        public virtual decimal Amount { get; set; }
        public virtual DateTime AllocationDate { get; set; }
    }

    public partial class TradingAllocationAdjustmentHelper
    {
        private readonly TradingAllocationAdjustment _owner;
        internal TradingAllocationAdjustmentHelper(TradingAllocationAdjustment owner) { _owner = owner; }

        /// <summary>Lowers the credits to allocate until they no more than cover the debits.</summary>
        public void ReduceCreditAllocations()
        {
            var excess = Math.Abs(_owner.BaseCreditAllocateThisTimeTotal) - Math.Abs(_owner.DebitAllocateThisTimeTotal);
            foreach (var e in _owner.CreditEntries.Cast<TradingAllocationEntryView>().Reverse())
            {
                if (excess <= 0) break;
                var cut = Math.Min(excess, Math.Abs(e.AllocateThisTime));
                e.AllocateThisTime -= Math.Sign(e.AllocateThisTime) * cut;
                excess -= cut;
            }
        }
    }

    /// <summary>The reference an instrument was posted with.</summary>
    public partial class PostingReference
    {
        internal PostingReference(long urn) { URN = urn; }
        public long URN { get; }
    }

    /// <summary>Exchange rates of an instrument (the stand-in works in the base currency).</summary>
    public partial class CurrencyCoordinatorFactory : ObjectFactory<CurrencyCoordinatorFactory, CurrencyCoordinator>
    {
    }

    public partial class CurrencyCoordinator
    {
        public int UserExchangeRateType { get; set; }
        public FinancialCurrency CurrencyFrom { get; set; }
        public FinancialCurrency CurrencyTo { get; set; }
        public void Reset() { ExchangeRate = 1m; }

        public decimal CurrencyFromRate { get; set; } = 1m;
        public decimal CurrencyToRate { get; set; } = 1m;
        public decimal DefinedCurrencyFromRate { get; set; } = 1m;
        public decimal DefinedCurrencyToRate { get; set; } = 1m;
        public decimal ExchangeRate { get; set; } = 1m;
        /// <summary>Works out the rate from the currencies' rates to the base currency.</summary>
        public CurrencyCoordinator CalculateCurrencyRates()
        {
            var from = CurrencyFrom?.ExchangeRate ?? 1m;
            var to = CurrencyTo?.ExchangeRate ?? 1m;
            if (CurrencyFrom != null || CurrencyTo != null) ExchangeRate = from == 0 ? 1m : to / from;
            return this;
        }
        public void ResetFlags() { }
        public void CopyRates(CurrencyCoordinator from) { if (from != null) ExchangeRate = from.ExchangeRate; }
        public CurrencyCoordinator Copy() => (CurrencyCoordinator)MemberwiseClone();

        /// <summary>Takes the rates of another coordinator.</summary>
        public void Copy(CurrencyCoordinator from)
        {
            if (from == null || ReferenceEquals(from, this)) return;
            CurrencyFromRate = from.CurrencyFromRate;
            CurrencyToRate = from.CurrencyToRate;
            DefinedCurrencyFromRate = from.DefinedCurrencyFromRate;
            DefinedCurrencyToRate = from.DefinedCurrencyToRate;
            ExchangeRate = from.ExchangeRate;
        }
    }

    public partial class ValueCoordinator
    {
        private readonly TradingInstrument _owner;
        internal ValueCoordinator(TradingInstrument owner) { _owner = owner; }
        public void CalculateValues() => _owner.CalculateValues();
    }

    /// <summary>A document posted to a customer or supplier account: its values and analysis.</summary>
    public abstract partial class TradingInstrument : PersistableBusinessObject, ProjectCosting.Integration.IProjectAnalysed
    {
        List<ProjectCosting.Integration.PCProjectTradingAnalysisCoordinator> ProjectCosting.Integration.IProjectAnalysed.ProjectCoordinators { get; } = new List<ProjectCosting.Integration.PCProjectTradingAnalysisCoordinator>();

        private NominalAnalysisItems _nominal;
        private TaxAnalysisItems _tax;

        public virtual Trader Trader { get; set; }
        public virtual string InstrumentNo { get; set; }
        public virtual string SecondReferenceNo { get; set; }
        public virtual DateTime InstrumentDate { get; set; } = DateTime.Today;
        public virtual DateTime DueDate { get; set; }
        public virtual decimal NetValue { get; set; }
        public virtual decimal TaxValue { get; set; }
        public virtual decimal DiscountValue { get; set; }
        public virtual decimal DiscountPercent { get; set; }
        public virtual decimal TaxDiscountValue { get; set; }
        public virtual short DiscountDays { get; set; }
        public virtual bool CalculationFlag { get; set; }
        public virtual bool SuppressExceedsCreditLimitException { get; set; }
        public virtual string InstrumentItemNarrative { get; set; }
        public virtual decimal GrossValue => NetValue + TaxValue;
        public virtual CurrencyCoordinator CurrencyCoordinator { get; } = new CurrencyCoordinator();
        public virtual CurrencyCoordinator DocumentToBaseCurrencyRate => CurrencyCoordinator;
        public virtual CurrencyCoordinator DocumentToAccountCurrencyRate => CurrencyCoordinator;
        public virtual ValueCoordinator ValueCoordinator => new ValueCoordinator(this);
        public virtual PostingReference PostingReference { get; protected set; }
        public virtual long ActualPostedAccountEntryID { get; protected set; }

        public virtual NominalAnalysisItems NominalAnalysisItems => _nominal ?? (_nominal = new NominalAnalysisItems());
        public virtual TaxAnalysisItems TaxAnalysisItems => _tax ?? (_tax = new TaxAnalysisItems());
        public virtual decimal NominalAnalysisTotal => NominalAnalysisItems.Cast<NominalAnalysisItem>().Sum(i => i.Amount);
        public virtual decimal TaxAmountTotal => TaxAnalysisItems.Cast<TaxAnalysisItem>().Sum(i => i.TaxAmount);
        public virtual decimal EarlySettlementTaxDiscountTotal => TaxAnalysisItems.Cast<TaxAnalysisItem>().Sum(i => i.TaxDiscountAmount);

        /// <summary>The kind of entry the instrument posts and the sign of its value on the account.</summary>
        internal abstract TradingAccountEntryTypeEnum EntryType { get; }
        internal abstract int AccountSign { get; }

        /// <summary>Makes the header values follow the analysis when they have not been given.</summary>
        public virtual void CalculateValues()
        {
            if (NetValue == 0) NetValue = NominalAnalysisTotal;
            if (TaxValue == 0) TaxValue = TaxAmountTotal;
        }

        /// <summary>Checks the instrument before it is posted.</summary>
        public virtual void Validate()
        {
            if (Trader == null) throw new Ex10484Exception("An account must be given.");
            if (string.IsNullOrWhiteSpace(InstrumentNo)) throw new SageAccountingException("A reference must be given.");
        }

        /// <summary>Posts the instrument: an account entry with the next URN, its nominal and tax
        /// entries, and the account balance.</summary>
        public override void Update()
        {
            Validate();
            CalculateValues();
            var urn = Sage.ObjectStore.DataStore.Next("URN");
            var entry = NewEntry();
            entry.URN = urn;
            entry.TraderID = Key(Trader);
            entry.InstrumentNo = InstrumentNo;
            entry.SecondReferenceNo = SecondReferenceNo;
            entry.InstrumentDate = InstrumentDate;
            entry.DueDate = DueDate == default(DateTime) ? InstrumentDate.AddDays(Trader.PaymentTermsDays) : DueDate;
            entry.DiscountDays = DiscountDays;
            entry.EntryType = EntryType;
            entry.DocumentNetValue = NetValue;
            entry.DocumentTaxValue = TaxValue;
            entry.DocumentGrossValue = GrossValue;
            entry.DocumentDiscountValue = EntrySign * DiscountValue;
            entry.DocumentTaxDiscountValue = EntrySign * TaxDiscountValue;
            entry.DocumentOutstandingValue = EntrySign * GrossValue;
            entry.UserName = Application.ActiveUserName;
            entry.PostedDate = DateTime.Today;
            entry.Update();
            ActualPostedAccountEntryID = Key(entry).Value;
            PostNominal(urn);
            foreach (var c in ((ProjectCosting.Integration.IProjectAnalysed)this).ProjectCoordinators) c.Post(urn);
            // The balance moves from the stored one: another document of the batch may have
            // moved it since this account object was read.
            var stored = (Trader)Activator.CreateInstance(Trader.GetType());
            if (stored.Read(Trader.PrimaryKey.GetDbKey())) Trader.Balance = stored.Balance;
            Trader.Balance += AccountSign * GrossValue;
            Trader.Update();
            PostingReference = new PostingReference(urn);
        }

        internal abstract TradingAccountEntry NewEntry();

        /// <summary>Posts the nominal analysis, the tax and the control account for the URN.</summary>
        internal virtual void PostNominal(long urn)
        {
            var source = Meta.Table;
            foreach (NominalAnalysisItem i in NominalAnalysisItems)
                NominalLedger.PostedNominalAccountEntry.Post(urn, i.NominalSpecification, -AccountSign * i.Amount, InstrumentNo, i.Narrative ?? InstrumentItemNarrative, InstrumentDate, source, 0, i.TransactionAnalysisCode);
            if (TaxValue != 0)
                NominalLedger.PostedNominalAccountEntry.Post(urn, NominalSpecification.ForSetting("TaxControlAccount"), -AccountSign * TaxValue, InstrumentNo, "Tax", InstrumentDate, source, (int)TaxTypeEnum.Tax, null);
            NominalLedger.PostedNominalAccountEntry.Post(urn, NominalSpecification.ForSetting(ControlAccountSetting), AccountSign * GrossValue, InstrumentNo, Trader.Reference, InstrumentDate, source, 0, null);
        }

        internal abstract string ControlAccountSetting { get; }
    }

    /// <summary>An invoice or credit note.</summary>
    public abstract partial class TradingNotificationInstrument : TradingInstrument
    {
        public virtual bool IsSettledImmediately { get; set; }
        public virtual bool IsVATAdjustmentDocumentExpected { get; set; }

        public override void Validate()
        {
            base.Validate();
            if (NominalAnalysisItems.Count > 0 && NetValue != 0 && NominalAnalysisTotal != NetValue)
                throw new SageAccountingException("The nominal analysis (" + NominalAnalysisTotal + ") does not match the goods value (" + NetValue + ").");
            if (TaxAnalysisItems.Count > 0 && TaxValue != 0 && TaxAmountTotal != TaxValue)
                throw new SageAccountingException("The tax analysis (" + TaxAmountTotal + ") does not match the tax value (" + TaxValue + ").");
        }
    }

    /// <summary>A receipt or payment.</summary>
    public abstract partial class TradingBankInstrument : TradingInstrument
    {
        private FinancialCurrency _chequeCurrency;

        public virtual Sage.Accounting.CashBook.Bank Bank { get; set; }
        /// <summary>The currency of the cheque: the bank's until another is set.</summary>
        public virtual FinancialCurrency ChequeCurrency { get => _chequeCurrency ?? Bank?.Currency; set => _chequeCurrency = value; }
        public virtual decimal TraderChequeValue { get; set; }
        public virtual bool NoTransactionsWarningProcessed { get; set; }
        public virtual FinancialCurrency TraderCurrency => Trader?.Currency;
        public virtual CurrencyCoordinator ChequeToAccountCurrencyRate => CurrencyCoordinator;

        public override void Validate()
        {
            base.Validate();
            if (Bank == null) throw new SageAccountingException("A bank account must be given.");
        }

        internal override void PostNominal(long urn)
        {
            base.PostNominal(urn);
            NominalLedger.PostedNominalAccountEntry.Post(urn, Bank.NominalSpecification, -AccountSign * GrossValue, InstrumentNo, Trader.Reference, InstrumentDate, Meta.Table, 0, null);
            Bank.Balance += -AccountSign * GrossValue;
            Bank.Update();
        }
    }

    public partial class NominalAnalysisItem
    {
        public virtual NominalSpecification NominalSpecification { get; set; }
        public virtual decimal Amount { get; set; }
        public virtual string Narrative { get; set; }
        public virtual string TransactionAnalysisCode { get; set; }
        public virtual bool DoValidateNominalSpecification { get; set; }
    }

    public partial class NominalAnalysisItems : List<NominalAnalysisItem>
    {
        public NominalAnalysisItem AddNew()
        {
            var i = new NominalAnalysisItem();
            Add(i);
            return i;
        }
    }

    public partial class TaxAnalysisItem : MetaDataObject
    {
        private decimal _goods;

        public virtual TaxCode TaxCode { get; set; }
        /// <summary>The goods value; unless the calculation flag is set, the tax follows it at the
        /// rate of the tax code.</summary>
        public virtual decimal Goods
        {
            get => _goods;
            set
            {
                _goods = value;
                if (!CalculationFlag && TaxCode != null) TaxAmount = Math.Round(value * TaxCode.Rate / 100m, 2);
            }
        }
        public virtual decimal TaxAmount { get; set; }
        public virtual decimal DiscountAmount { get; set; }
        public virtual decimal TaxDiscountAmount { get; set; }
        public virtual bool CalculationFlag { get; set; }
    }

    public partial class TaxAnalysisItems : List<TaxAnalysisItem>
    {
        public TaxAnalysisItem AddNew()
        {
            var i = new TaxAnalysisItem();
            Add(i);
            return i;
        }
    }
}
