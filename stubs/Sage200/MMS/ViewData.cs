// Stand-in for the Sage 200 SDK (not the real SDK): Sage.MMS.View.Data - the list views of
// customers, suppliers, stock items, sales orders and invoices.
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.Stock;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.MMS.View.Data.SalesLedger
{
    /// <summary>A customer as the lists show it.</summary>
    [PersistentObject(TableName = "SLCustomerAccount")]
    public partial class CustomerView : Sage.Common.DataAccess.View
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "SLCustomerAccountID")]
        public virtual DbKey SLCustomerAccountID => PrimaryKey.GetDbKey();
        [MetaDataField(ColumnName = "Reference")]
        [Alias("AccountReference")]
        public virtual string CustomerAccountNumber { get; set; }
        [MetaDataField(ColumnName = "Name")]
        public virtual string CustomerAccountName { get; set; }
        [MetaDataField(ColumnName = "ShortName")]
        public virtual string CustomerAccountShortName { get; set; }
        [MetaDataField(ColumnName = "Balance")]
        public virtual decimal AccountBalance { get; set; }
        public virtual decimal CreditLimit { get; set; }
        [MetaDataField(ColumnName = "OnHold")]
        public virtual bool AccountIsOnHold { get; set; }
        [MetaDataField(ColumnName = "EarlySettlementDiscountDays")]
        public virtual short DaysEarlySettlementDiscApplies { get; set; }
        public virtual decimal EarlySettlementDiscountPercent { get; set; }
        public virtual string DefaultNominalAccountNumber { get; set; }
        public virtual string DefaultNominalCostCentre { get; set; }
        public virtual string DefaultNominalDepartment { get; set; }
        [MetaDataField(ColumnName = "MainTelephoneSubscriberNumber")]
        public virtual string ContactTelephone { get; set; }
        public virtual int AccountStatus { get; set; }
        [Alias("SYSAccountStatusID")]
        public virtual int SYSAccountStatusID => AccountStatus;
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
        public virtual DbKey DefaultTaxCodeDbKey { get; set; }
        public virtual DbKey CurrencyDbKey { get; set; }

        public virtual Customer Customer => ObjectStoreEngine.Get<Customer>(SLCustomerAccountID);
        public virtual string PostCode => Customer?.MainAddress.PostCode;
        public virtual string DefaultTaxCode => Customer?.DefaultTaxCode?.Name;
        public virtual string CurrencySymbol => Customer?.Currency?.Symbol;
        public virtual decimal ValueOfCurrentOrdersInSOP =>
            new Sage.Accounting.SOP.SOPOrders().Where(o => o.CustomerDbKey == SLCustomerAccountID && o.DocumentStatus == Sage.Accounting.OrderProcessing.DocumentStatusEnum.Live).Sum(o => o.TotalGrossValue);
    }

    public partial class CustomerViews : PersistentObjectCollection<CustomerView>
    {
    }
}

namespace Sage.MMS.View.Data.PurchaseLedger
{
    /// <summary>A supplier as the lists show it.</summary>
    [PersistentObject(TableName = "PLSupplierAccount")]
    public partial class SupplierView : Sage.Common.DataAccess.View
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "PLSupplierAccountID")]
        public virtual DbKey PLSupplierAccountID => PrimaryKey.GetDbKey();
        [MetaDataField(ColumnName = "Reference")]
        [Alias("AccountReference")]
        public virtual string SupplierAccountNumber { get; set; }
        [MetaDataField(ColumnName = "Name")]
        public virtual string SupplierAccountName { get; set; }
        [MetaDataField(ColumnName = "ShortName")]
        public virtual string SupplierAccountShortName { get; set; }
        [MetaDataField(ColumnName = "Balance")]
        public virtual decimal AccountBalance { get; set; }
        public virtual decimal CreditLimit { get; set; }
        [MetaDataField(ColumnName = "OnHold")]
        public virtual bool AccountIsOnHold { get; set; }
        [MetaDataField(ColumnName = "EarlySettlementDiscountDays")]
        public virtual short DaysEarlySettlementDiscApplies { get; set; }
        public virtual decimal EarlySettlementDiscountPercent { get; set; }
        public virtual string DefaultNominalAccountNumber { get; set; }
        public virtual string DefaultNominalCostCentre { get; set; }
        public virtual string DefaultNominalDepartment { get; set; }
        [MetaDataField(ColumnName = "MainTelephoneSubscriberNumber")]
        public virtual string ContactTelephone { get; set; }
        public virtual int AccountStatus { get; set; }
        [Alias("SYSAccountStatusID")]
        public virtual int SYSAccountStatusID => AccountStatus;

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
        public virtual Supplier Supplier => ObjectStoreEngine.Get<Supplier>(PLSupplierAccountID);
        public virtual string PostCode => Supplier?.MainAddress.PostCode;
    }

    public partial class SupplierViews : PersistentObjectCollection<SupplierView>
    {
    }
}

namespace Sage.MMS.View.Data.Stock
{
    /// <summary>A stock item as the lists show it.</summary>
    [PersistentObject(TableName = "StockItem")]
    public partial class StockItemsView : Sage.Common.DataAccess.View
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "ItemID")]
        public virtual DbKey ItemID => PrimaryKey.GetDbKey();
        public virtual string Code { get; set; }
        public virtual string Name { get; set; }
        public virtual string Description { get; set; }
        public virtual string StockUnitName { get; set; }
        public virtual decimal AverageBuyingPrice { get; set; }
        public virtual decimal StandardCost { get; set; }
        public virtual bool UseDescriptionOnDocs { get; set; }
        public virtual SOPOrderFulfilmentMethodEnum SOPOrderFulfilmentMethod { get; set; }
        public virtual int StockItemStatus { get; set; }
        [Alias("StockItemStatusID")]
        public virtual int StockItemStatusID => StockItemStatus;
        public virtual DbKey ProductGroupDbKey { get; set; }

        public virtual StockItem StockItem => ObjectStoreEngine.Get<StockItem>(ItemID);
        public virtual decimal FreeStockQuantity => StockItem?.FreeStockQuantity ?? 0;
        [Alias("[ProductGroup].[Code]")]
        public virtual string ProductGroupCode => ObjectStoreEngine.Get<ProductGroup>(ProductGroupDbKey)?.Code;
    }

    public partial class StockItemsViews : PersistentObjectCollection<StockItemsView>
    {
    }
}

namespace Sage.MMS.View.Data.SOP
{
    /// <summary>A sales order as the lists show it.</summary>
    [PersistentObject(TableName = "SOPOrderReturn")]
    public partial class SalesOrderView : Sage.Accounting.SOP.Views.SOPOrderItemView
    {
    }

    public partial class SalesOrderViews : PersistentObjectCollection<SalesOrderView>
    {
    }
}

namespace Sage.MMS.View.Data.POP
{
    /// <summary>A purchase order as the lists show it.</summary>
    [PersistentObject(TableName = "POPOrderReturn")]
    public partial class PurchaseOrderView : Sage.Accounting.POP.Views.POPOrderItemView
    {
    }
}

namespace Sage.MMS.View.Data.Invoicing
{
    /// <summary>An invoice or credit note as the lists show it.</summary>
    [PersistentObject(TableName = "SOPInvoiceCredit")]
    public partial class InvoiceView : Sage.Common.DataAccess.View
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "SOPInvoiceCreditID")]
        public virtual DbKey SOPInvoiceCreditID => PrimaryKey.GetDbKey();
        public virtual string DocumentNo { get; set; }
        public virtual DateTime DocumentDate { get; set; }
        [Alias("CustomerAccountReference")]
        public virtual string CustomerReference { get; set; }
        public virtual string CustomerName { get; set; }
        public virtual decimal InvoicedGrossValue { get; set; }
        [Alias("DocumentStatusID")]
        public virtual Sage.Accounting.OrderProcessing.DocumentStatusEnum DocumentStatus { get; set; }
        [Alias("SOPInvoiceCreditTypeID")]
        public virtual Sage.Accounting.SOP.SOPInvoiceCreditTypeEnum InvoiceCreditType { get; set; }
    }
}

namespace Sage.MMS.View.Data
{
    /// <summary>A nominal account as the lists show it.</summary>
    [PersistentObject(TableName = "NLNominalAccount")]
    public partial class NominalAccountView : Sage.Accounting.Common.NominalAccountView
    {
    }
}
