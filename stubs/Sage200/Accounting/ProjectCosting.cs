// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.ProjectCosting - projects,
// project items and cost items, the views the project lists use, and the coordinators that carry
// project analysis on transactions and order lines.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.CashBook;
using Sage.Accounting.Common;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.TaxModule;
using Sage.Accounting.TaxModule.Views;
using Sage.Accounting.TradeLedger;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Accounting.ProjectCosting
{
    public enum PCIntegrationOptionTypeEnum
    {
        Auto = 0, SalesLedger = 1, PCIntegrationPLCreditors = 2, CashBook = 4, OrderProcessing = 8, StockControl = 16,
        SalesOrderInvoice = 32, PostProjectCostingInformationFromSales = 64, efpoaeNominalLedgerTransaction = 128,
        efpoaeTaggedOrderItem = 256, efpoaeTaggedSalesInvoiceItem = 512,
    }

    public enum PCProjectArchiveStatusEnum { Active = 0, Archived = 1 }
    public enum PCProjectItemTypeEnum { Project = 0, Group = 1, CostItem = 2 }
    public enum CostRevenueTypeEnum { Both = 0, CostOnly = 1, Revenue = 2 }
    public enum ProjectItemTypeEnum { Project = 0, Group = 1, Item = 2 }

    /// <summary>An item of a project's tree: the project itself, a group or a cost item.</summary>
    [PersistentObject(TableName = "PCProjectItem")]
    public partial class PCProjectItem : PersistableBusinessObject
    {
        [Alias("PCProjectItemID")]
        public virtual DbKey PCProjectItemID => PrimaryKey.GetDbKey();
        public virtual string Code { get; set; }
        public virtual string Title { get; set; }
        public virtual string Description { get; set; }
        [Alias("PCProjectItemTypeID")]
        public virtual PCProjectItemTypeEnum ItemType { get; set; }
        public virtual DbKey ParentItemID { get; set; }
        [Alias("PCProjectArchiveStatusID")]
        public virtual PCProjectArchiveStatusEnum ArchiveStatus { get; set; }
        public virtual bool AllowCosts { get; set; } = true;
        public virtual bool AllowRevenue { get; set; } = true;
        public virtual string StatusDescription { get; set; }
        public virtual string PercentageComplete { get; set; }
        public virtual string DefaultExpenseNominalAccountNumber { get; set; }
        public virtual string DefaultExpenseNominalCostCentre { get; set; }
        public virtual string DefaultExpenseNominalDepartment { get; set; }
        public virtual string DefaultRevenueNominalAccountNumber { get; set; }
        public virtual string DefaultRevenueNominalCostCentre { get; set; }
        public virtual string DefaultRevenueNominalDepartment { get; set; }
        [Alias("SLCustomerID")]
        public virtual DbKey CustomerDbKey { get; set; }

        public virtual NominalSpecification DefaultExpenseNominalCode =>
            new NominalSpecification { Reference = DefaultExpenseNominalAccountNumber, CostCentre = DefaultExpenseNominalCostCentre, Department = DefaultExpenseNominalDepartment };

        public virtual NominalSpecification DefaultRevenueNominalCode =>
            new NominalSpecification { Reference = DefaultRevenueNominalAccountNumber, CostCentre = DefaultRevenueNominalCostCentre, Department = DefaultRevenueNominalDepartment };

        protected internal override Type ConcreteType(IDictionary<string, object> row)
        {
            if (GetType() != typeof(PCProjectItem)) return GetType();
            row.TryGetValue("ItemType", out var t);
            switch ((PCProjectItemTypeEnum)Convert.ToInt32(t ?? 0))
            {
                case PCProjectItemTypeEnum.Project: return typeof(PCProject);
                case PCProjectItemTypeEnum.CostItem: return typeof(PCProjectCostItem);
                default: return typeof(PCProjectItem);
            }
        }
    }

    public partial class PCProjectItems : PersistentObjectCollection<PCProjectItem>
    {
    }

    public partial class PCProject : PCProjectItem
    {
        public PCProject() { ItemType = PCProjectItemTypeEnum.Project; }
    }

    public partial class PCProjectCostItem : PCProjectItem
    {
        public PCProjectCostItem() { ItemType = PCProjectItemTypeEnum.CostItem; }
    }

    public partial class PCProjectFactory : ObjectFactory<PCProjectFactory, PCProject>
    {
        public virtual PCProject Fetch(string code) => new PersistentObjectCollection<PCProject>().FirstOrDefault(p => string.Equals(p.Code, code, StringComparison.OrdinalIgnoreCase));
    }

    public partial class PCProjectItemFactory : ObjectFactory<PCProjectItemFactory, PCProjectItem>
    {
        public virtual PCProjectItem Fetch(string code) => new PCProjectItems().FirstOrDefault(p => string.Equals(p.Code, code, StringComparison.OrdinalIgnoreCase));
    }

    public partial class PCProjectItemsFactory : CollectionFactory<PCProjectItemsFactory, PCProjectItems>
    {
    }

    public partial class PCProjectCostItemFactory : ObjectFactory<PCProjectCostItemFactory, PCProjectCostItem>
    {
        public virtual PCProjectCostItem Fetch(string code) => new PersistentObjectCollection<PCProjectCostItem>().FirstOrDefault(p => string.Equals(p.Code, code, StringComparison.OrdinalIgnoreCase));
    }

    public partial class PCCostRevenueTransactionViews : PersistentObjectCollection<PCCostRevenueTransactionView>
    {
    }

    /// <summary>Finds the project transactions of posted entries.</summary>
    public partial class PCProjectEnquiryCoordinator
    {
        public PCCostRevenueTransactionViews GetCostRevenueTransactionsViewsForFinancialEnquiries(long urn)
        {
            var c = new PCCostRevenueTransactionViews();
            c.Query.Filters.Add(new Filter("URN", urn));
            return c;
        }
    }

    public partial class PCProjectEnquiryCoordinatorFactory : ObjectFactory<PCProjectEnquiryCoordinatorFactory, PCProjectEnquiryCoordinator>
    {
    }
}

namespace Sage.Accounting.ProjectCosting.Integration
{
    /// <summary>The project analysis of a transaction line.</summary>
    public partial class PCProjectAnalysisItem
    {
        public virtual PCProject Project { get; set; }
        public virtual PCProjectCostItem ProjectCostItem { get; set; }
        public virtual NominalSpecification NominalSpecification { get; set; }
        public virtual TaxCode TaxCode { get; set; }
        public virtual string Narrative { get; set; }
        public virtual decimal GoodsValue { get; set; }
        public virtual decimal UnitCost { get; set; }
    }

    public partial class PCProjectCostAnalysisItem : PCProjectAnalysisItem
    {
        public virtual decimal ValueToBill { get; set; }
    }

    public partial class PCProjectAnalysisItems : List<PCProjectAnalysisItem>
    {
        public PCProjectAnalysisItem AddNew()
        {
            var i = new PCProjectCostAnalysisItem { TaxCode = DefaultTaxCode };
            Add(i);
            return i;
        }
    }

    /// <summary>Carries the project analysis of a ledger or cash book transaction; the items are
    /// recorded as project transactions under the URN the transaction is posted with.</summary>
    public partial class PCProjectTradingAnalysisCoordinator
    {
        public string TransactionAnalysisHeading { get; set; }
        public bool AsCostElseRevenue { get; set; } = true;
        public PCProjectAnalysisItems ProjectAnalysisItems { get; } = new PCProjectAnalysisItems();

        private IProjectAnalysed _transaction;

        /// <summary>Joins the coordinator to the transaction it analyses.</summary>
        internal T For<T>(IProjectAnalysed transaction) where T : PCProjectTradingAnalysisCoordinator
        {
            _transaction = transaction;
            transaction?.ProjectCoordinators.Add(this);
            ProjectAnalysisItems.DefaultTaxCode = (transaction as TradeLedger.TradingInstrument)?.Trader?.DefaultTaxCode;
            return (T)this;
        }

        /// <summary>Records the items as project transactions of the URN (those of an invoice or
        /// credit note signed as it posts to its account).</summary>
        internal void Post(long urn)
        {
            foreach (var i in ProjectAnalysisItems)
            {
                var item = i.ProjectCostItem ?? (PCProjectItem)i.Project;
                new PCCostRevenueTransactionView
                {
                    URN = urn, ProjectItem = item?.PrimaryKey.GetDbKey() ?? DbKey.Null, ProjectCode = i.Project?.Code,
                    ParentProjectItemTitle = i.Project?.Title, Narrative = i.Narrative ?? TransactionAnalysisHeading,
                    NominalAccountNumber = i.NominalSpecification?.Reference, NominalCostCentre = i.NominalSpecification?.CostCentre,
                    NominalDepartment = i.NominalSpecification?.Department, TaxCode = i.TaxCode?.Code.ToString(),
                    ActualGoodsAmount = ((_transaction as TradeLedger.TradingNotificationInstrument)?.AccountSign ?? 1) * i.GoodsValue,
                }.Update();
            }
        }
    }

    /// <summary>A transaction that project analysis can be attached to.</summary>
    internal interface IProjectAnalysed
    {
        List<PCProjectTradingAnalysisCoordinator> ProjectCoordinators { get; }
    }

    public partial class PCProjectSalesInvoiceAnalysisCoordinator : PCProjectTradingAnalysisCoordinator
    {
    }

    public partial class PCProjectSalesInvoiceAnalysisCoordinatorFactory : ObjectFactory<PCProjectSalesInvoiceAnalysisCoordinatorFactory, PCProjectSalesInvoiceAnalysisCoordinator>
    {
        public virtual PCProjectSalesInvoiceAnalysisCoordinator CreateNew(TradingNotificationInstrument instrument) => CreateNew().For<PCProjectSalesInvoiceAnalysisCoordinator>(instrument);
    }

    public partial class PCProjectPurchaseInvoiceAnalysisCoordinator : PCProjectTradingAnalysisCoordinator
    {
    }

    public partial class PCProjectPurchaseInvoiceAnalysisCoordinatorFactory : ObjectFactory<PCProjectPurchaseInvoiceAnalysisCoordinatorFactory, PCProjectPurchaseInvoiceAnalysisCoordinator>
    {
        public virtual PCProjectPurchaseInvoiceAnalysisCoordinator CreateNew(TradingNotificationInstrument instrument) => CreateNew().For<PCProjectPurchaseInvoiceAnalysisCoordinator>(instrument);
    }

    public partial class PCProjectPurchaseCreditNoteAnalysisCoordinator : PCProjectTradingAnalysisCoordinator
    {
    }

    public partial class PCProjectPurchaseCreditNoteAnalysisCoordinatorFactory : ObjectFactory<PCProjectPurchaseCreditNoteAnalysisCoordinatorFactory, PCProjectPurchaseCreditNoteAnalysisCoordinator>
    {
        public virtual PCProjectPurchaseCreditNoteAnalysisCoordinator CreateNew(TradingNotificationInstrument instrument) => CreateNew().For<PCProjectPurchaseCreditNoteAnalysisCoordinator>(instrument);
    }

    public partial class PCProjectNominalReceiptAnalysisCoordinator : PCProjectTradingAnalysisCoordinator
    {
    }

    public partial class PCProjectNominalReceiptAnalysisCoordinatorFactory : ObjectFactory<PCProjectNominalReceiptAnalysisCoordinatorFactory, PCProjectNominalReceiptAnalysisCoordinator>
    {
        public virtual PCProjectNominalReceiptAnalysisCoordinator CreateNew(NominalSettlementJournalInstrument instrument) => CreateNew().For<PCProjectNominalReceiptAnalysisCoordinator>(instrument);
    }

    public partial class PCProjectNominalPaymentAnalysisCoordinator : PCProjectNominalReceiptAnalysisCoordinator
    {
    }

    public partial class PCProjectNominalPaymentAnalysisCoordinatorFactory : ObjectFactory<PCProjectNominalPaymentAnalysisCoordinatorFactory, PCProjectNominalPaymentAnalysisCoordinator>
    {
        public virtual PCProjectNominalPaymentAnalysisCoordinator CreateNew(NominalSettlementJournalInstrument instrument) => CreateNew().For<PCProjectNominalPaymentAnalysisCoordinator>(instrument);
    }

    /// <summary>The project of purchase order lines: what is set is written to the lines.</summary>
    public partial class POPOrderLineCoordinator
    {
        private readonly List<TradeDocumentLine> _lines = new List<TradeDocumentLine>();

        public POPOrderLineCoordinator() { }
        internal POPOrderLineCoordinator(IEnumerable lines) { _lines.AddRange(lines.OfType<TradeDocumentLine>()); }

        public PCProject Project
        {
            get => ObjectStoreEngine.Get<PCProject>(_lines.FirstOrDefault()?.ProjectDbKey);
            set { foreach (var l in _lines) l.ProjectDbKey = value?.PrimaryKey.GetDbKey(); }
        }

        public PCProjectCostItem ProjectCostItem
        {
            get => ObjectStoreEngine.Get<PCProjectCostItem>(_lines.FirstOrDefault()?.ProjectItemDbKey);
            set { foreach (var l in _lines) l.ProjectItemDbKey = value?.PrimaryKey.GetDbKey(); }
        }
    }

    public partial class POPOrderLineCoordinatorFactory : ObjectFactory<POPOrderLineCoordinatorFactory, POPOrderLineCoordinator>
    {
        public virtual POPOrderLineCoordinator CreateNew(IEnumerable lines) => new POPOrderLineCoordinator(lines);
    }
}

namespace Sage.Accounting.ProjectCosting.Views
{
    /// <summary>The cost items and groups of a project.</summary>
    [PersistentObject(TableName = "PCProjectItem")]
    public partial class PCProjectCostAndGroupItemView : View
    {
        public virtual string Code { get; set; }
        public virtual string Title { get; set; }
        public virtual string Description { get; set; }
        [MetaDataField(ColumnName = "ItemType")]
        public virtual DbKey PCProjectItemTypeID { get; set; }
        public virtual DbKey ParentItemID { get; set; }
        public virtual bool AllowCosts { get; set; }
        public virtual bool AllowRevenue { get; set; }
        public virtual string DefaultRevenueNominalAccountNumber { get; set; }
        public virtual string DefaultRevenueNominalCostCentre { get; set; }
        public virtual string DefaultRevenueNominalDepartment { get; set; }
        public virtual PCProjectCostItem ProjectItem => ObjectStoreEngine.Get<PCProjectCostItem>(PrimaryKey.GetDbKey());

        public PCProjectCostAndGroupItemView() { }
    }

    public partial class PCProjectCostAndGroupItemViews : PersistentObjectCollection<PCProjectCostAndGroupItemView>
    {
        public PCProjectCostAndGroupItemViews() { }

        /// <summary>The cost items (and groups) under a project that take costs, revenue or both.</summary>
        public PCProjectCostAndGroupItemViews(PCProjectItem pcProject, PCIntegrationOptionTypeEnum pcCostRevenueOptionType, CostRevenueTypeEnum costRevenueType)
        {
            Query.Filters.Add(new Filter("ParentItemID", pcProject?.PrimaryKey.GetDbKey() ?? DbKey.Null));
            if (costRevenueType == CostRevenueTypeEnum.CostOnly) Query.Filters.Add(new Filter("AllowCosts", true));
            if (costRevenueType == CostRevenueTypeEnum.Revenue) Query.Filters.Add(new Filter("AllowRevenue", true));
        }
    }

    [PersistentObject(TableName = "PCProjectItem")]
    public partial class PCProjectCostItemView : PCProjectCostAndGroupItemView
    {
    }

    public partial class PCProjectCostItemViews : PersistentObjectCollection<PCProjectCostItemView>
    {
        public PCProjectCostItemViews() { }

        public PCProjectCostItemViews(PCProjectItem project, CostRevenueTypeEnum costRevenueType)
        {
            Query.Filters.Add(new Filter("ParentItemID", project?.PrimaryKey.GetDbKey() ?? DbKey.Null));
            Query.Filters.Add(new Filter("ItemType", PCProjectItemTypeEnum.CostItem));
            if (costRevenueType == CostRevenueTypeEnum.CostOnly) Query.Filters.Add(new Filter("AllowCosts", true));
            if (costRevenueType == CostRevenueTypeEnum.Revenue) Query.Filters.Add(new Filter("AllowRevenue", true));
        }
    }

    /// <summary>A project with its status.</summary>
    [PersistentObject(TableName = "PCProjectItem")]
    public partial class PCProjectStatusView : View
    {
        public virtual string Code { get; set; }
        public virtual string Title { get; set; }
        public virtual string StatusDescription { get; set; }
        public virtual string PercentageComplete { get; set; }
    }

    public partial class PCProjectStatusViews : PersistentObjectCollection<PCProjectStatusView>
    {
        public PCProjectStatusViews() { Query.Filters.Add(new Filter("ItemType", PCProjectItemTypeEnum.Project)); }
    }
}
