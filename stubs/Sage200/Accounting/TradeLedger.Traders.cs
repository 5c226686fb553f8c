// Stand-in for the Sage 200 SDK (not the real SDK): the trader members that the customer,
// customer delivery address, supplier and supplier price list server parts (056, 055, 074, 075)
// call and the shared stand-in lacks; and the tables the parts of a trader are kept in (the demo
// company's TraderAddress, TraderContactValue and TraderContactRole, and one table each for the
// other parts), so that one part's rows are not read as another's.
using System.Linq;
using Sage.Accounting.SystemManager;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;
using Sage.Accounting.TradeLedger;

namespace Sage.Accounting.TradeLedger
{
    public abstract partial class Trader
    {
        private string _statusReason;

        /// <summary>The company's home country, which a new account and its address start with.</summary>
        internal static CountryCode BaseCountry => CountryCodeFactory.Factory.Fetch(SystemSettingFactory.Factory.Fetch().BaseCountryCode);

        /// <summary>A new account starts in the home country with the company's default tax code.</summary>
        internal T Defaulted<T>() where T : Trader
        {
            CountryCode = BaseCountry;
            DefaultTaxCode = TaxModule.TaxCodeFactory.Factory.Fetch(SystemSettingFactory.Factory.Fetch().DefaultTaxCode);
            return (T)this;
        }

        /// <summary>A new account saved without a reference, in a ledger whose settings generate
        /// account references, gets the next free number.</summary>
        internal void GenerateReference(TradeLedger ledger, string counter)
        {
            if (!IsNew || !string.IsNullOrWhiteSpace(Reference) || !ledger.GenerateAccountReference) return;
            string reference;
            do reference = DataStore.Next(counter).ToString("D8");
            while (ObjectStoreEngine.Query(GetType(), new Query { Filters = { new Filter("Reference", reference) } }, null).Any());
            Reference = reference;
        }

        /// <summary>Why the account has its status (a column of the account; empty when none).</summary>
        public virtual string StatusReason
        {
            get => _statusReason ?? string.Empty;
            set => _statusReason = value;
        }
    }

    [PersistentObject(TableName = "TraderAddress")]
    public partial class TraderAddress
    {
        protected internal override void OnAddedToParent(PersistentObject parent)
        {
            base.OnAddedToParent(parent);
            if (IsNew && (CountryCodeDbKey == null || CountryCodeDbKey.IsNull)) AddressCountryCode = Trader.BaseCountry;
        }
    }

    [PersistentObject(TableName = "TraderCreditInfo")]
    public partial class TraderCreditInfo
    {
        /// <summary>The credit details a trader gets when it has none yet name the company's
        /// default credit bureau and credit position.</summary>
        protected internal override void OnAddedToParent(PersistentObject parent)
        {
            base.OnAddedToParent(parent);
            if (!IsNew) return;
            if (SYSCreditBureauDbKey == null || SYSCreditBureauDbKey.IsNull)
                SYSCreditBureau = SYSCreditBureausFactory.Factory.CreateNew().Cast<SYSCreditBureau>().FirstOrDefault(b => b.IsDefault);
            if (SYSCreditPositionDbKey == null || SYSCreditPositionDbKey.IsNull)
                SYSCreditPosition = SYSCreditPositionsFactory.Factory.CreateNew().Cast<SYSCreditPosition>().FirstOrDefault(p => p.IsDefault);
        }
    }

    [PersistentObject(TableName = "TraderContactValue")]
    public partial class TraderContactValue
    {
    }

    [PersistentObject(TableName = "TraderContactRole")]
    public partial class TraderContactRole
    {
    }

    [PersistentObject(TableName = "TraderDocumentType")]
    public partial class TraderDocumentType
    {
    }
}

namespace Sage.Accounting.SystemManager
{
    public partial class SystemSetting
    {
        /// <summary>The tax code (its number) new customer and supplier accounts take.</summary>
        public virtual short DefaultTaxCode { get; set; } = 1;
    }
}

namespace Sage.Accounting.SalesLedger
{
    public partial class Customer
    {
        protected internal override void OnSaving()
        {
            GenerateReference(SalesLedger, "SLCustomerAccountNumber");
            base.OnSaving();
        }
    }

    public partial class CustomerFactory
    {
        public override Customer CreateNew()
        {
            return base.CreateNew().Defaulted<Customer>();
        }
    }

    [PersistentObject(TableName = "SLCustomerAttachment")]
    public partial class CustomerAttachment
    {
    }
}

namespace Sage.Accounting.PurchaseLedger
{
    public partial class Supplier
    {
        protected internal override void OnSaving()
        {
            GenerateReference(PurchaseLedgerFactory.Factory.Fetch(), "PLSupplierAccountNumber");
            base.OnSaving();
        }
    }

    public partial class SupplierFactory
    {
        public override Supplier CreateNew()
        {
            return base.CreateNew().Defaulted<Supplier>();
        }
    }

    [PersistentObject(TableName = "PLSupplierAttachment")]
    public partial class SupplierAttachment
    {
    }

    [PersistentObject(TableName = "PLSupplierBank")]
    public partial class SupplierBank
    {
    }
}
