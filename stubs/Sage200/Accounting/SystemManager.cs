// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.SystemManager - company
// settings and lists: currencies, countries, salutations, contact roles, credit bureaus and
// positions, cost centres and departments.
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.NominalLedger;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Accounting.SystemManager
{
    public enum StatementLayoutTypeEnum { Standard = 0, OpenItem = 1, BalanceForward = 2 }

    /// <summary>The company settings, including the control accounts postings use.</summary>
    [PersistentObject(TableName = "SYSCompanySetting")]
    public partial class SystemSetting : PersistableBusinessObject
    {
        public virtual bool UseSegmentedAddress { get; set; }
        public virtual string DebtorsControlAccount { get; set; }
        public virtual string CreditorsControlAccount { get; set; }
        public virtual string TaxControlAccount { get; set; }
        public virtual string DefaultCostCentre { get; set; }
        public virtual string DefaultDepartment { get; set; }
        public virtual string BaseCountryCode { get; set; }
    }

    public enum TransactionDateValidationClassificationEnum { Valid = 0, Suspense = 1, Invalid = 2 }

    /// <summary>A financial year of the company and whether it is open for postings.</summary>
    [PersistentObject(TableName = "SYSFinancialYear")]
    public partial class FinancialYear : PersistableBusinessObject
    {
        public virtual DateTime YearStartDate { get; set; }
        public virtual DateTime YearEndDate { get; set; }
        public virtual bool IsOpen { get; set; } = true;
    }

    /// <summary>Checks transaction dates against the company's financial years.</summary>
    public partial class TransactionDateValidation
    {
        /// <summary>Valid in an open year, Suspense in a closed one, Invalid outside every year.</summary>
        public TransactionDateValidationClassificationEnum Classify(DateTime date, LedgerNumberEnum ledger, out Exceptions.SageAccountingException exception)
        {
            var year = new PersistentObjectCollection<FinancialYear>().FirstOrDefault(y => date.Date >= y.YearStartDate.Date && date.Date <= y.YearEndDate.Date);
            if (year == null)
            {
                exception = new Exceptions.SageAccountingException("The date " + date.ToShortDateString() + " is not in a financial year of the company.");
                return TransactionDateValidationClassificationEnum.Invalid;
            }
            if (!year.IsOpen)
            {
                exception = new Exceptions.SageAccountingException("The date " + date.ToShortDateString() + " is in a closed financial year.");
                return TransactionDateValidationClassificationEnum.Suspense;
            }
            exception = null;
            return TransactionDateValidationClassificationEnum.Valid;
        }
    }

    public partial class TransactionDateValidationFactory : ObjectFactory<TransactionDateValidationFactory, TransactionDateValidation>
    {
    }

    public partial class SystemSettingFactory : ObjectFactory<SystemSettingFactory, SystemSetting>
    {
        public virtual SystemSetting Fetch() => Settings.Single<SystemSetting>();
    }

    [PersistentObject(TableName = "SYSCountryCode")]
    public partial class CountryCode : PersistableBusinessObject
    {
        public virtual string Code { get; set; }
        public virtual string Name { get; set; }
        public virtual bool IsECMember { get; set; }
    }

    public partial class CountryCodes : PersistentObjectCollection<CountryCode>
    {
    }

    public partial class CountryCodesFactory : CollectionFactory<CountryCodesFactory, CountryCodes>
    {
    }

    public partial class CountryCodeFactory : ObjectFactory<CountryCodeFactory, CountryCode>
    {
        public virtual CountryCode Fetch(string code) => new CountryCodes().FirstOrDefault(c => string.Equals(c.Code, code, StringComparison.OrdinalIgnoreCase));
    }

    [PersistentObject(TableName = "SYSCurrencyISOCode")]
    public partial class CurrencyISOCode : PersistableBusinessObject
    {
        public virtual string Code { get; set; }
        public virtual string Name { get; set; }
    }

    public partial class CurrencyISOCodes : PersistentObjectCollection<CurrencyISOCode>
    {
    }

    public partial class CurrencyISOCodesFactory : CollectionFactory<CurrencyISOCodesFactory, CurrencyISOCodes>
    {
    }

    /// <summary>A currency the company trades in.</summary>
    [PersistentObject(TableName = "SYSCurrency")]
    public partial class FinancialCurrency : PersistableBusinessObject
    {
        [Alias("SYSCurrencyID", "CurrencyID")]
        public virtual DbKey SYSCurrency => PrimaryKey.GetDbKey();
        public virtual DbKey CurrencyISOCodeDbKey { get; set; }
        public virtual string Name { get; set; }
        public virtual string Symbol { get; set; }
        public virtual bool ThisIsBaseCurrency { get; set; }
        public virtual bool ThisIsEuroCurrency { get; set; }
        public virtual decimal ExchangeRate { get; set; } = 1m;

        public virtual string SymbolName => Symbol + " " + Name;
        /// <summary>The company's base currency.</summary>
        public static FinancialCurrency CoreCurrency => FinancialCurrencyFactory.Factory.GetBaseCurrency();

        public virtual CurrencyISOCode CurrencyISOCode
        {
            get => Link<CurrencyISOCode>(CurrencyISOCodeDbKey);
            set => CurrencyISOCodeDbKey = Key(value);
        }
    }

    public partial class FinancialCurrencies : PersistentObjectCollection<FinancialCurrency>
    {
    }

    public partial class FinancialCurrenciesFactory : CollectionFactory<FinancialCurrenciesFactory, FinancialCurrencies>
    {
    }

    public partial class FinancialCurrencyFactory : ObjectFactory<FinancialCurrencyFactory, FinancialCurrency>
    {
        public virtual FinancialCurrency GetBaseCurrency() => new FinancialCurrencies().FirstOrDefault(c => c.ThisIsBaseCurrency);

        public virtual FinancialCurrency FetchByISOCode(CurrencyISOCode code) =>
            new FinancialCurrencies().FirstOrDefault(c => c.CurrencyISOCodeDbKey == code?.PrimaryKey.GetDbKey());
    }

    [PersistentObject(TableName = "SYSCreditBureau")]
    public partial class SYSCreditBureau : PersistableBusinessObject
    {
        public virtual string Name { get; set; }
        public virtual string WebSite { get; set; }
        public virtual string CheckingURL { get; set; }
        public virtual bool IsDefault { get; set; }
    }

    public partial class SYSCreditBureaus : PersistentObjectCollection<SYSCreditBureau>
    {
    }

    public partial class SYSCreditBureausFactory : CollectionFactory<SYSCreditBureausFactory, SYSCreditBureaus>
    {
    }

    [PersistentObject(TableName = "SYSCreditPosition")]
    public partial class SYSCreditPosition : PersistableBusinessObject
    {
        public virtual DbKey SYSCreditPositionID => PrimaryKey.GetDbKey();
        public virtual string Name { get; set; }
        public virtual bool IsDefault { get; set; }
    }

    public partial class SYSCreditPositions : PersistentObjectCollection<SYSCreditPosition>
    {
    }

    public partial class SYSCreditPositionsFactory : CollectionFactory<SYSCreditPositionsFactory, SYSCreditPositions>
    {
    }

    [PersistentObject(TableName = "SYSSalutation")]
    public partial class Salutation : PersistableBusinessObject
    {
        public virtual string Code { get; set; }
        public virtual string Description { get; set; }
    }

    public partial class Salutations : PersistentObjectCollection<Salutation>
    {
    }

    public partial class SalutationsFactory : CollectionFactory<SalutationsFactory, Salutations>
    {
    }

    /// <summary>A role a trader contact can hold.</summary>
    [PersistentObject(TableName = "SYSTraderContactRole")]
    public partial class SYSTraderContactRole : PersistableBusinessObject
    {
        [Alias("RoleName")]
        public virtual string Name { get; set; }
        public virtual bool UseForCustomerAccounts { get; set; }
        public virtual bool UseForSupplierAccounts { get; set; }
        public virtual bool UseWithDocuments { get; set; }
        public virtual bool IsAccountRole { get; set; }
        public virtual bool IsDefaultRole { get; set; }
        public virtual bool IsMandatory { get; set; }

        public virtual string Role => Name;

        public virtual bool IsSameObject(SYSTraderContactRole other) => other != null && Key(this) == Key(other);
    }

    public partial class SYSTraderContactRoles : PersistentObjectCollection<SYSTraderContactRole>
    {
    }

    public partial class SYSTraderContactRolesFactory : CollectionFactory<SYSTraderContactRolesFactory, SYSTraderContactRoles>
    {
        public virtual SYSTraderContactRoles FetchRolesUsedForSalesContacts(bool includeAccountRole) => Fetch("UseForCustomerAccounts", includeAccountRole);
        public virtual SYSTraderContactRoles FetchRolesUsedForPurchaseContacts(bool includeAccountRole) => Fetch("UseForSupplierAccounts", includeAccountRole);

        private static SYSTraderContactRoles Fetch(string column, bool includeAccountRole)
        {
            var c = new SYSTraderContactRoles();
            c.Query.Filters.Add(new Filter(column, true));
            if (!includeAccountRole) c.Query.Filters.Add(new Filter("IsAccountRole", false));
            return c;
        }
    }

    public partial class SYSTraderContactRoleFactory : ObjectFactory<SYSTraderContactRoleFactory, SYSTraderContactRole>
    {
        public virtual SYSTraderContactRole FetchAccountRole() => new SYSTraderContactRoles().FirstOrDefault(r => r.IsAccountRole);
    }

    public partial class CostCentresFactory : CollectionFactory<CostCentresFactory, CostCentres>
    {
    }

    public partial class DepartmentsFactory : CollectionFactory<DepartmentsFactory, Departments>
    {
    }

    public partial class SYSDocumentLayoutVersionsFactory : CollectionFactory<SYSDocumentLayoutVersionsFactory, Sage.Accounting.Common.SYSDocumentLayoutVersions>
    {
        /// <summary>The layouts of a document type.</summary>
        public virtual Sage.Accounting.Common.SYSDocumentLayoutVersions Fetch(object documentType)
        {
            var c = new Sage.Accounting.Common.SYSDocumentLayoutVersions();
            c.Query.Filters.Add(new Filter("DocumentTypeID", Convert.ToInt64(documentType)));
            return c;
        }
    }
}
