// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.TaxModule - tax codes and the
// views of taxed nominal entries.
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Accounting.TaxModule
{
    public enum EcTermsEnum
    {
        NonEcCustomer = 0, EcMemberCustomer = 1, EcMemberCustomerAndProvidedViaEDI = 2, NonEcSupplierReversed = 3,
        NonEcSuplierRevChargeEDI = 4, BothNonEcCustomerAndSupplier = 5,
    }

    [PersistentObject(TableName = "SYSTaxRate")]
    public partial class TaxCode : PersistableBusinessObject
    {
        [Alias("SYSTaxRateID")]
        public virtual DbKey SYSTaxRate => PrimaryKey.GetDbKey();
        public virtual short Code { get; set; }
        [Alias("Description")]
        public virtual string Name { get; set; }
        public virtual decimal Rate { get; set; }
        public virtual decimal TaxRate => Rate;
        public virtual EcTermsEnum ECTerms { get; set; }
    }

    public partial class TaxCodes : PersistentObjectCollection<TaxCode>
    {
    }

    public partial class TaxCodesFactory : CollectionFactory<TaxCodesFactory, TaxCodes>
    {
    }

    public partial class TaxCodeFactory : ObjectFactory<TaxCodeFactory, TaxCode>
    {
        public virtual TaxCode Fetch(short code) => new TaxCodes().FirstOrDefault(c => c.Code == code);
    }
}

namespace Sage.Accounting.TaxModule.Views
{
    /// <summary>A tax entry of the nominal ledger.</summary>
    [PersistentObject(TableName = "NLPostedNominalTran")]
    public partial class TaxAccountEntryView : View
    {
        [MetaDataField(ColumnName = "UniqueReferenceNumber")]
        public virtual long URN { get; set; }
        public virtual long Code { get; set; }
        public virtual string Name { get; set; }
        public virtual int EntryType { get; set; }
        [MetaDataField(ColumnName = "GoodsValueInBaseCurrency")]
        public virtual decimal TaxAmount { get; set; }
        public virtual decimal TaxRate { get; set; }
    }

    /// <summary>A nominal entry with its account.</summary>
    [PersistentObject(TableName = "NLPostedNominalTran")]
    public partial class NominalAccountEntryView : View
    {
        [MetaDataField(ColumnName = "UniqueReferenceNumber")]
        public virtual long URN { get; set; }
        public virtual string AccountNumber { get; set; }
        public virtual string AccountCostCentre { get; set; }
        public virtual string AccountDepartment { get; set; }
        public virtual string AccountName { get; set; }
        public virtual string Narrative { get; set; }
        public virtual decimal GoodsValueInBaseCurrency { get; set; }
    }

    /// <summary>A project cost or revenue transaction.</summary>
    [PersistentObject(TableName = "PCCostRevenueTransaction")]
    public partial class PCCostRevenueTransactionView : View
    {
        public virtual long URN { get; set; }
        public virtual DbKey ProjectItem { get; set; }
        public virtual string ProjectCode { get; set; }
        public virtual string ParentProjectItemTitle { get; set; }
        public virtual string Narrative { get; set; }
        public virtual string NominalAccountNumber { get; set; }
        public virtual string NominalCostCentre { get; set; }
        public virtual string NominalDepartment { get; set; }
        public virtual string TaxCode { get; set; }
        public virtual decimal ActualGoodsAmount { get; set; }
        public virtual decimal TaxAmountInBaseCurrency { get; set; }
        public virtual decimal DiscountAmountInBaseCurrency { get; set; }
    }
}
