// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.SOP - sales orders, quotes,
// returns, invoices and credit notes with their lines (saved with the next document number, stock
// allocated to standard lines, invoices posted to the sales ledger), delivery addresses, payment
// methods, settings and the invoice printing coordinators.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.CashBook;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.PriceBook;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.Stock;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TaxModule;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Accounting
{
    [PersistentObject(TableName = "SOPOrderReturn")]
    public abstract partial class PersistentSOPOrderReturn : TradeDocument
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "SOPOrderReturnID")]
        [Alias("SOPOrderReturnDbKey", "Key_SOPOrderReturns_SOPOrderReturnID")]
        public virtual DbKey SOPOrderReturn => PrimaryKey.GetDbKey();
    }

    [PersistentObject(TableName = "SOPInvoiceCredit")]
    public partial class PersistentSOPInvoiceCredit : PersistableBusinessObject
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "SOPInvoiceCreditID")]
        [Alias("Key_SOPInvoiceCredits_SOPInvoiceCreditID")]
        public virtual DbKey SOPInvoiceCredit => PrimaryKey.GetDbKey();
    }

    /// <summary>A line of a sales document.</summary>
    [PersistentObject(TableName = "SOPOrderReturnLine")]
    public partial class PersistentSOPOrderReturnLine : TradeDocumentLine
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "SOPOrderReturnLineID")]
        [Alias("SOPOrderLineID", "SOPOrderReturnLineDbKey")]
        public virtual DbKey SOPOrderReturnLine => PrimaryKey.GetDbKey();

        [Alias("SOPOrderReturnDbKey")]
        public virtual DbKey SOPOrderReturnID { get; set; }
        public virtual decimal UnitSellingPrice { get; set; }
        public virtual decimal CostPrice { get; set; }
        public virtual decimal ChargeValue { get; set; }
        public virtual DateTime PromisedDeliveryDate { get; set; }
        public virtual string PickingListComment { get; set; }
        public virtual string DespatchNoteComment { get; set; }
        public virtual string SellingUnitDescription { get; set; }
        public virtual decimal SellingUnitWeight { get; set; }
        public virtual decimal DespatchReceiptQuantity { get; set; }
        public virtual decimal InvoiceCreditQuantity { get; set; }
        public virtual decimal AllocatedQuantity { get; set; }
        public virtual bool IsComplete { get; set; }
        public virtual bool ShowOnCustomerDocs { get; set; } = true;
        public virtual SOP.SOPShowOnPickingListEnum ShowOnPickingListType { get; set; }
        public virtual SOP.SOPConfirmationIntentEnum ConfirmationIntentType { get; set; }
        public virtual SOPOrderFulfilmentMethodEnum FulfilmentMethod { get; set; }
        public virtual DbKey SellingUnitDbKey { get; set; }
        public virtual DbKey PricingUnitDbKey { get; set; }

        internal override decimal UnitPrice => LineType == LineTypeEnum.EnumLineTypeCharge ? ChargeValue : UnitSellingPrice;
    }

    [PersistentObject(TableName = "SOPInvoiceCreditLine")]
    public partial class PersistentSOPInvoiceCreditLine : PersistableBusinessObject
    {
        public virtual DbKey SOPInvoiceCreditID { get; set; }
        public virtual DbKey SOPOrderReturnLineID { get; set; }
        public virtual string ItemCode { get; set; }
        public virtual string ItemDescription { get; set; }
        public virtual decimal InvoiceCreditQuantity { get; set; }
        public virtual decimal LineTotalValue { get; set; }
        public virtual decimal LineTaxValue { get; set; }
    }

    /// <summary>The sales order processing settings.</summary>
    [PersistentObject(TableName = "SOPSetting")]
    public partial class PersistentSOPSetting : PersistableBusinessObject
    {
        public virtual bool AutoGenOrderReturnNos { get; set; } = true;
        public virtual bool RecordCancelledOrdLines { get; set; }
        public virtual bool UseSameCCDeptAsCustomer { get; set; }
        public virtual bool RevenueNominalAcctSameAs { get; set; }
        public virtual bool AllocateStkOnOrderEntry { get; set; }
        public virtual bool AmendAnalysisCodes { get; set; } = true;
        public virtual bool AmendHeaderAnalysisCodes { get; set; } = true;
        public virtual bool AmendNominalCodes { get; set; } = true;
        public virtual bool UserLogonAsOrderTaker { get; set; }
        public virtual bool UseCardProcessing { get; set; }
        public virtual DbKey CashOrderAccountDbKey { get; set; }
        public virtual SalesLedger.Customer CashOrderAccount => Link<SalesLedger.Customer>(CashOrderAccountDbKey);
        public virtual SOP.SOPConfirmationIntentEnum DefaultFreeTextConfirmIntent { get; set; }
    }
}

namespace Sage.Accounting.SOP
{
    public enum SOPConfirmationIntentEnum
    {
        ltSOPConfNoRequired = 0, Manual = 1, ltSOPConfByFax = 2, Despatch = 3, Collect = 4, MustConfirmIfNotExported = 5, OnHold = 6, RequiresModification = 7,
    }

    public enum SOPDocumentTypeEnum
    {
        SOPOrder = 0, ORDER = 0, EnumSOPDocumentTypeSalesOrder = 0,
        SOPReturn = 1, CREDIT_RETURN = 1,
        SalesQuote = 2, BLANKET = 3, Invoice = 4, CreditNote = 5, EnumSOPDocumentTypeCreditNote = 5,
    }

    public enum SOPInvoiceCreditTypeEnum { EnumSOPInvoiceCreditTypeInvoice = 0, tSOPInvoice = 0, EnumSOPInvoiceCreditTypeCreditNote = 1 }
    public enum SOPShowOnPickingListEnum { Yes = 0, Show = 0, ShowOnPickingSlip = 0, AccountDocument = 0, No = 1, DontShowOnPickingSlip = 1, None = 1 }
    public enum SOPOrderPaymentTypeEnum { Full = 0, FullPayment = 0, Partial = 1 }
    public enum StockItemTypeEnum { Stock = 0, Service = 1, EnumStockItemTypeService = 1, EWD = 2, EnumStockItemTypeNonStock = 3 }
    public enum CustomerAccountTypeEnum { Normal = 0, Cash = 1, CASH = 1 }

    /// <summary>A sales order, return, quote or invoice.</summary>
    public partial class SOPOrderReturn : PersistentSOPOrderReturn
    {
        private SOPOrderReturnLines _lines;
        private PersistentObjectCollection<SOPDocDelAddress> _address;

        [Alias("DocumentTypeID")]
        public virtual SOPDocumentTypeEnum DocumentType { get; set; }
        [Alias("SLCustomerAccountID", "CustomerID")]
        public virtual DbKey CustomerDbKey { get; set; }
        public virtual string CustomerDocumentNo { get; set; }
        public virtual CustomerAccountTypeEnum CustomerType { get; set; }
        public virtual string CRMReference { get; set; }
        public virtual string ExternalReference { get; set; }
        public virtual string Priority { get; set; }
        public virtual bool UseInvoiceAddress { get; set; } = true;
        public virtual bool InvoicePaymentImmediately { get; set; }
        public virtual bool PaymentWithOrder { get; set; }
        public virtual SOPOrderPaymentTypeEnum PaymentType { get; set; }
        public virtual decimal PaymentValue { get; set; }
        public virtual string PaymentReference { get; set; }
        public virtual DbKey PaymentMethodDbKey { get; set; }
        public virtual DbKey PaymentBankAccountDbKey { get; set; }
        public virtual DiscountOrSurchargeTypeEnum DiscountOrSurchargeType { get; set; }
        public virtual DocumentProgressStatusEnum AllocatedStatus { get; set; }
        public virtual DocumentProgressStatusEnum DespatchReceiptStatus { get; set; }
        public virtual DocumentProgressStatusEnum InvoiceCreditStatus { get; set; }
        public virtual DocumentProgressStatusEnum CancelledStatus { get; set; }
        public virtual bool ReadyForAllocation { get; set; }
        public virtual bool ReadyForDespatchReceipt { get; set; }
        public virtual bool ReadyForInvoicePrint { get; set; }
        public virtual bool PaymentInvoiced { get; set; }
        public virtual DbKey SourceDocumentDbKey { get; set; }

        public virtual Customer Customer
        {
            get => Link<Customer>(CustomerDbKey);
            set
            {
                CustomerDbKey = Key(value);
                if (value != null && IsNew)
                {
                    SettlementDiscPercent = value.EarlySettlementDiscountPercent;
                    SettlementDiscountDays = value.EarlySettlementDiscountDays;
                    if (value.TradingAccountType == EnumTradingAccountType.Cash) CustomerType = CustomerAccountTypeEnum.Cash;
                }
            }
        }

        public virtual SOPPaymentMethod PaymentMethod
        {
            get => Link<SOPPaymentMethod>(PaymentMethodDbKey);
            set => PaymentMethodDbKey = Key(value);
        }

        public virtual Bank PaymentBankAccount
        {
            get => Link<Bank>(PaymentBankAccountDbKey);
            set => PaymentBankAccountDbKey = Key(value);
        }

        public virtual FinancialCurrency Currency => Customer?.Currency ?? FinancialCurrencyFactory.Factory.GetBaseCurrency();
        public virtual SOPOrderReturnLines Lines => ChildList(ref _lines, "SOPOrderReturnID");
        public virtual SOPDocDelAddress SOPDocDelAddress => OneChild(ref _address, "SOPOrderReturnID");
        public virtual SOPLedger SOPLedger => new SOPLedger();
        public virtual StockLedger StockLedger => new StockLedger();
        public virtual SOPUserPermission SOPUserPermission => SOPUserPermissions.ForUser(Application.ActiveUserNumber);

        public virtual bool IsAmendable => DocumentStatus != DocumentStatusEnum.Completed && DocumentStatus != DocumentStatusEnum.EnumDocumentStatusCancelled;
        public virtual bool IsComplete => DocumentStatus == DocumentStatusEnum.Completed;
        public virtual bool IsFullyDespatched => DespatchReceiptStatus == DocumentProgressStatusEnum.Complete;
        public virtual bool IsFullyInvoiced => InvoiceCreditStatus == DocumentProgressStatusEnum.Complete;
        public virtual bool IsPartiallyInvoiced => InvoiceCreditStatus == DocumentProgressStatusEnum.Partial;
        public virtual IList<SOPOrderReturnLine> LinesReadyToPrint => Lines.Cast<SOPOrderReturnLine>().Where(l => !l.IsComplete).ToList();

        /// <summary>Whether the document would take the customer over the credit limit.</summary>
        public virtual bool IsCreditLimitExceeded => Customer != null && Customer.CreditLimit > 0 && Customer.Balance + TotalGrossValue > Customer.CreditLimit;

        internal override IEnumerable<TradeDocumentLine> DocumentLines => Lines.Cast<TradeDocumentLine>();
        internal override string NumberCounter => DocumentType == SOPDocumentTypeEnum.SOPReturn ? "SOPReturnNo" : DocumentType == SOPDocumentTypeEnum.SalesQuote ? "SOPQuoteNo" : "SOPOrderNo";
        internal override bool AutoNumber => SOPLedger.Setting.AutoGenOrderReturnNos;

        protected internal override Type ConcreteType(IDictionary<string, object> row)
        {
            row.TryGetValue("DocumentType", out var t);
            switch ((SOPDocumentTypeEnum)Convert.ToInt32(t ?? 0))
            {
                case SOPDocumentTypeEnum.SOPReturn: return typeof(SOPReturn);
                case SOPDocumentTypeEnum.SalesQuote: return typeof(SOPQuote);
                case SOPDocumentTypeEnum.Invoice: return typeof(SOPInvoiceOrder);
                case SOPDocumentTypeEnum.CreditNote: return typeof(SOPCreditNoteReturn);
                default: return typeof(SOPOrder);
            }
        }

        /// <summary>Checks the customer, then saves the document, allocating stock to new standard lines.</summary>
        public override void Post()
        {
            var customer = Customer ?? throw new Ex20235Exception("A customer must be given.");
            if (customer.OnHold && DocumentType == SOPDocumentTypeEnum.SOPOrder)
                Application.AllowableWarnings.Raise(this, new CustomerOnHoldException("The customer " + customer.Reference + " is on hold."));
            CalculateValues();
            if (IsCreditLimitExceeded && DocumentType == SOPDocumentTypeEnum.SOPOrder)
                Application.AllowableWarnings.Raise(this, new CustomerHasExceededCreditLimitException("The order takes " + customer.Reference + " over the credit limit."));
            foreach (var line in Lines.OfType<SOPStandardItemLine>()) line.Allocate();
            base.Post();
        }
    }

    public partial class SOPOrder : SOPOrderReturn
    {
        public SOPOrder() { DocumentType = SOPDocumentTypeEnum.SOPOrder; }
    }

    public partial class SOPReturn : SOPOrderReturn
    {
        public SOPReturn() { DocumentType = SOPDocumentTypeEnum.SOPReturn; }
    }

    public partial class SOPQuote : SOPOrderReturn
    {
        public SOPQuote() { DocumentType = SOPDocumentTypeEnum.SalesQuote; }

        public virtual SOPOrderConversionSummary OrderConversionSummary { get; private set; } = new SOPOrderConversionSummary();

        /// <summary>Makes a sales order of the quote, with its lines; the quote is completed.</summary>
        public virtual SOPOrder ConvertToOrder(bool keepQuote)
        {
            var order = new SOPOrder
            {
                Customer = Customer, CustomerDocumentNo = CustomerDocumentNo, DocumentDate = DateTime.Today, WarehouseDbKey = WarehouseDbKey,
                RequestedDeliveryDate = RequestedDeliveryDate, PromisedDeliveryDate = PromisedDeliveryDate, DocumentDiscountPercent = DocumentDiscountPercent,
                CRMReference = CRMReference, ExternalReference = ExternalReference, SourceDocumentDbKey = SOPOrderReturn,
            };
            foreach (SOPOrderReturnLine l in Lines)
            {
                var copy = (SOPOrderReturnLine)Activator.CreateInstance(l.GetType());
                foreach (var f in l.Fields)
                    if (f.Meta != null && !f.Meta.IsKey && !f.Meta.IsTransient && f.Name != "SOPOrderReturnID") copy.Fields[f.Name].Value = f.Value;
                order.Lines.Add(copy);
            }
            order.Post();
            DocumentStatus = DocumentStatusEnum.Completed;
            Update();
            OrderConversionSummary = new SOPOrderConversionSummary();
            OrderConversionSummary.ConversionSummaryItems.Add(new SOPOrderConversionSummaryItem { ConversionDescription = "Quotation " + DocumentNo + " converted to order " + order.DocumentNo });
            return order;
        }
    }

    public partial class SOPOrderConversionSummary
    {
        public List<SOPOrderConversionSummaryItem> ConversionSummaryItems { get; } = new List<SOPOrderConversionSummaryItem>();
    }

    public partial class SOPOrderConversionSummaryItem
    {
        public string ConversionDescription { get; set; }
    }

    /// <summary>An invoice entered through Invoicing: posting it posts a sales ledger invoice.</summary>
    public partial class SOPInvoiceOrder : SOPOrderReturn
    {
        public SOPInvoiceOrder() { DocumentType = SOPDocumentTypeEnum.Invoice; }

        public virtual IList<PersistentSOPInvoiceCreditLine> SOPInvoiceCreditLines =>
            new PersistentObjectCollection<PersistentSOPInvoiceCreditLine>().Where(l => Lines.Any(x => Key(x) == l.SOPOrderReturnLineID)).ToList();

        public static SOPOrderReturn FetchInvoiceOrder(DbKey key) => ObjectStoreEngine.Get<SOPInvoiceOrder>(key);

        internal virtual SOPInvoiceCreditTypeEnum InvoiceCreditType => SOPInvoiceCreditTypeEnum.EnumSOPInvoiceCreditTypeInvoice;

        /// <summary>Saves the document and, unless it is held, invoices it.</summary>
        public override void Post()
        {
            base.Post();
            if (DocumentStatus != DocumentStatusEnum.OnHold && InvoiceCreditStatus != DocumentProgressStatusEnum.Complete) SOPInvoiceCredit.Invoice(this, InvoiceCreditType);
        }
    }

    public partial class SOPCreditNoteReturn : SOPInvoiceOrder
    {
        public SOPCreditNoteReturn() { DocumentType = SOPDocumentTypeEnum.CreditNote; }
        internal override SOPInvoiceCreditTypeEnum InvoiceCreditType => SOPInvoiceCreditTypeEnum.EnumSOPInvoiceCreditTypeCreditNote;
        public static SOPOrderReturn FetchCreditNoteReturn(DbKey key) => ObjectStoreEngine.Get<SOPCreditNoteReturn>(key);
    }

    public partial class SOPOrders : PersistentObjectCollection<SOPOrder>
    {
    }

    public partial class SOPReturns : PersistentObjectCollection<SOPReturn>
    {
    }

    public partial class SOPQuotes : PersistentObjectCollection<SOPQuote>
    {
    }

    [PersistentObject(TableName = "SOPDocDelAddress")]
    public partial class SOPDocDelAddress : PersistableBusinessObject
    {
        public virtual DbKey SOPOrderReturnID { get; set; }
        public virtual string PostalName { get; set; }
        public virtual string AddressLine1 { get; set; }
        public virtual string AddressLine2 { get; set; }
        public virtual string AddressLine3 { get; set; }
        public virtual string AddressLine4 { get; set; }
        public virtual string City { get; set; }
        public virtual string County { get; set; }
        public virtual string PostCode { get; set; }
        public virtual string Country { get; set; }
        public virtual string Contact { get; set; }
        public virtual string TelephoneNo { get; set; }
        public virtual string FaxNo { get; set; }
        public virtual string EmailAddress { get; set; }
        public virtual string TaxNo { get; set; }
        public virtual DbKey CountryCodeDbKey { get; set; }
        public virtual DbKey TaxCodeDbKey { get; set; }

        public virtual CountryCode CountryCode
        {
            get => Link<CountryCode>(CountryCodeDbKey);
            set => CountryCodeDbKey = Key(value);
        }

        public virtual TaxCode TaxCode
        {
            get => Link<TaxCode>(TaxCodeDbKey);
            set => TaxCodeDbKey = Key(value);
        }
    }

    /// <summary>A line of a sales document.</summary>
    public partial class SOPOrderReturnLine : PersistentSOPOrderReturnLine
    {
        private SOPOrderReturn _parent;
        private PersistentObjectCollection<PersistentSOPInvoiceCreditLine> _invoiceLines;

        public virtual SOPOrderReturn SOPOrderReturn
        {
            get => _parent ?? (_parent = Link<SOPOrderReturn>(SOPOrderReturnID));
            set
            {
                _parent = value;
                SOPOrderReturnID = Key(value);
                if (value != null && !value.Lines.Contains(this)) value.Lines.Add(this);
            }
        }

        public virtual SOPLedger SOPLedger => new SOPLedger();
        public virtual bool IsLineDeletable => DespatchReceiptQuantity == 0 && InvoiceCreditQuantity == 0;
        public virtual IList<PersistentSOPInvoiceCreditLine> InvoiceCreditLines => ChildList(ref _invoiceLines, "SOPOrderReturnLineID").ToList();

        protected internal override void OnAddedToParent(PersistentObject parent) => _parent = parent as SOPOrderReturn;

        protected internal override Type ConcreteType(IDictionary<string, object> row)
        {
            row.TryGetValue("LineType", out var t);
            switch ((LineTypeEnum)Convert.ToInt32(t ?? 0))
            {
                case LineTypeEnum.FreeText: return typeof(SOPFreeTextLine);
                case LineTypeEnum.AdditionalCharge: return typeof(SOPAdditionalChargeLine);
                case LineTypeEnum.Comment: return typeof(SOPCommentLine);
                default: return typeof(SOPStandardItemLine);
            }
        }

        /// <summary>Takes the line off its document (cancelled lines are kept when asked).</summary>
        public virtual void RemoveLine(bool keepAsCancelled)
        {
            if (DespatchReceiptQuantity > 0 || InvoiceCreditQuantity > 0)
                throw new LineHasBeenPartiallyDespatchedException("The line " + ItemCode + " has been despatched or invoiced and cannot be removed.");
            if (AllocatedQuantity > 0) Application.AllowableWarnings.Raise(this, new LineHasAllocatedStockException("The line " + ItemCode + " has stock allocated."));
            SOPOrderReturn?.Lines.Remove(this);
        }

        /// <summary>Adds the line to its document; a line of a saved document is saved now.</summary>
        public override void Post()
        {
            if (_parent != null && !_parent.Lines.Contains(this)) _parent.Lines.Add(this);
            if (_parent == null || _parent.IsStored)
            {
                if (_parent != null) SOPOrderReturnID = Key(_parent);
                RecalculateValues();
                Update();
            }
        }

        public override void Post(bool keepCancelledLines) => Post();
        /// <summary>Works out the line as validation checks it; Post saves it.</summary>
        public override void Confirm() => RecalculateValues();
    }

    public partial class SOPOrderReturnLines : PersistentObjectCollection<SOPOrderReturnLine>
    {
    }

    /// <summary>A line with a price: a standard item or free text line.</summary>
    public abstract partial class SOPTradeLine : SOPOrderReturnLine
    {
    }

    public partial class SOPStandardItemLine : SOPTradeLine
    {
        public SOPStandardItemLine() { LineType = LineTypeEnum.EnumLineTypeStandard; }

        [MetaDataField(IsTransient = true)]
        public virtual decimal ToAllocateQuantity { get; set; }
        [MetaDataField(IsTransient = true)]
        public virtual decimal StockUnitToAllocateQuantity { get; set; }

        /// <summary>
        /// StockItemType is fixed at Stock in this stub, whatever item the line holds. In Sage 200
        /// it follows the type of the line's stock item, such as service or non-stock.
        /// </summary>
        public virtual StockItemTypeEnum StockItemType => StockItemTypeEnum.Stock;
        public virtual TraceableAllocationAdjustment TraceableAllocationAdjustment => null;

        /// <summary>A new item prices the line: the item's price in the customer's price band, or
        /// in the standard band where the item has none there; a price given later stands.</summary>
        public override StockItem Item
        {
            get => base.Item;
            set
            {
                var changed = value != null && ItemID != Key(value);
                base.Item = value;
                if (!changed) return;
                var prices = value.StockItemPrices.Cast<StockItemPrice>().ToList();
                var band = SOPOrderReturn?.Customer?.PriceBandDbKey;
                var price = prices.FirstOrDefault(p => band != null && p.PriceBandDbKey == band && !p.UseStandard)
                    ?? prices.FirstOrDefault(p => p.PriceBand?.ThisIsTheStandardBand == true);
                if (price != null) UnitSellingPrice = price.Price;
            }
        }

        public virtual StockItemUnit SellingUnit
        {
            get => Link<StockItemUnit>(SellingUnitDbKey);
            set { SellingUnitDbKey = Key(value); SellingUnitDescription = value?.Unit?.Name; }
        }

        public virtual StockItemUnit PricingUnit
        {
            get => Link<StockItemUnit>(PricingUnitDbKey);
            set { PricingUnitDbKey = Key(value); PricingUnitDescription = value?.Unit?.Name; }
        }

        /// <summary>Allocates the stock asked for from the line's warehouse; short free stock
        /// raises a warning unless it is allowed for the line.</summary>
        internal void Allocate()
        {
            var wanted = ToAllocateQuantity != 0 ? ToAllocateQuantity : StockUnitToAllocateQuantity;
            if (wanted <= 0 && !(SOPLedger.Setting.AllocateStkOnOrderEntry && IsNew)) return;
            if (wanted <= 0) wanted = LineQuantity;
            var wi = WarehouseItem;
            if (wi == null) return;
            var free = wi.Holding.FreeStockAvailable;
            if (wanted > free)
            {
                Application.AllowableWarnings.Raise(this, new StockItemHoldingInsufficientException("There is not enough free stock of " + ItemCode + " to allocate " + wanted + "."));
                wanted = Math.Max(0, free);
            }
            foreach (var bin in wi.Bins.OrderBy(b => b.AllocationPriority))
            {
                if (wanted <= 0) break;
                var take = Math.Min(wanted, bin.QuantityInStock - bin.QuantityAllocated);
                if (take <= 0) continue;
                bin.QuantityAllocated += take;
                bin.Update();
                AllocatedQuantity += take;
                wanted -= take;
            }
            ToAllocateQuantity = StockUnitToAllocateQuantity = 0;
        }

        internal override void CheckLine()
        {
            base.CheckLine();
            if (FulfilmentMethod == SOPOrderFulfilmentMethodEnum.Stock && !(SOPOrderReturn is SOPQuote) && (WarehouseItemDbKey == null || WarehouseItemDbKey.IsNull))
                throw new Ex20301Exception("A warehouse must be given for line " + ItemCode + ".");
        }
    }

    /// <summary>The batch and serial numbers allocated to a line (none in the demo company).</summary>
    public partial class TraceableAllocationAdjustment
    {
        /// <summary>
        /// AutoSelect does nothing in this stub, so no batch or serial numbers are ever picked. In
        /// Sage 200 it selects them for the allocation.
        /// </summary>
        public void AutoSelect() { }
    }

    public partial class SOPFreeTextLine : SOPTradeLine
    {
        public SOPFreeTextLine() { LineType = LineTypeEnum.EnumLineTypeFreeText; }
    }

    public partial class SOPAdditionalChargeLine : SOPOrderReturnLine
    {
        public SOPAdditionalChargeLine() { LineType = LineTypeEnum.EnumLineTypeCharge; LineQuantity = 1; }

        public virtual SOPAdditionalCharge StoredCharge
        {
            get => Link<SOPAdditionalCharge>(StoredChargeDbKey);
            set
            {
                StoredChargeDbKey = Key(value);
                if (value == null) return;
                ItemCode = value.Code;
                ItemDescription = value.Name;
                NominalSpecification = value.NominalCode?.NominalSpecification ?? NominalSpecification;
                if (TaxCodeDbKey == null || TaxCodeDbKey.IsNull) TaxCodeDbKey = value.TaxCodeDbKey;
            }
        }
    }

    public partial class SOPCommentLine : SOPOrderReturnLine
    {
        public SOPCommentLine() { LineType = LineTypeEnum.EnumLineTypeComment; }
    }

    [PersistentObject(TableName = "SOPAdditionalCharge")]
    public partial class SOPAdditionalCharge : PersistableBusinessObject
    {
        public virtual string Code { get; set; }
        public virtual string Name { get; set; }
        public virtual decimal ChargeValue { get; set; }
        public virtual DbKey NLNominalAccountID { get; set; }
        public virtual DbKey TaxCodeDbKey { get; set; }
        public virtual NominalLedger.NominalCode NominalCode => Link<NominalLedger.NominalCode>(NLNominalAccountID);
    }

    public partial class SOPAdditionalCharges : PersistentObjectCollection<SOPAdditionalCharge>
    {
    }

    [PersistentObject(TableName = "SOPPaymentMethod")]
    public partial class SOPPaymentMethod : PersistableBusinessObject
    {
        public virtual string Name { get; set; }
        public virtual DbKey BankDbKey { get; set; }
        public virtual Bank PaymentBankAccount => Link<Bank>(BankDbKey);
    }

    public partial class SOPPaymentMethods : PersistentObjectCollection<SOPPaymentMethod>
    {
        public SOPPaymentMethods() { }

        /// <summary>The methods usable with or without card processing; the demo company's
        /// methods (cash and cheque) need none, so all are listed.</summary>
        public SOPPaymentMethods(bool useCardProcessing) { }
    }

    public partial class SOPSetting : PersistentSOPSetting
    {
    }

    /// <summary>The sales order processing module.</summary>
    public partial class SOPLedger
    {
        public SOPSetting Setting => Settings.Single<SOPSetting>();
        public static SOPLedger CreateNew() => new SOPLedger();
    }

    public partial class SOPLedgerFactory : ObjectFactory<SOPLedgerFactory, SOPLedger>
    {
        public virtual SOPLedger Fetch() => new SOPLedger();
    }

    /// <summary>What a user may override when entering sales orders.</summary>
    [PersistentObject(TableName = "SOPUserPermission")]
    public partial class SOPUserPermission : PersistableBusinessObject
    {
        public virtual int UserNumber { get; set; }
        public virtual DbKey WarehouseDbKey { get; set; }
        public virtual bool OverridePricesDiscounts { get; set; } = true;
        public virtual bool OverrideConfirmationMethod { get; set; } = true;
        public virtual bool OverrideCostPrice { get; set; } = true;
        public virtual bool OverrideFulfilmentMethod { get; set; } = true;
        public virtual bool OverrideCreditHolds { get; set; } = true;
        public virtual Warehouse FullOrderEntryWarehouse => Link<Warehouse>(WarehouseDbKey);
    }

    public partial class SOPUserPermissions : PersistentObjectCollection<SOPUserPermission>
    {
        public virtual SOPUserPermission FetchByNumber(int userNumber) => ForUser(userNumber);

        internal static SOPUserPermission ForUser(int userNumber) =>
            new SOPUserPermissions().FirstOrDefault(p => p.UserNumber == userNumber) ?? new SOPUserPermission { UserNumber = userNumber };
    }

    /// <summary>A customer's delivery address.</summary>
    [PersistentObject(TableName = "SLCustomerLocation")]
    public partial class CustDeliveryAddress : PersistableBusinessObject
    {
        [Alias("SLCustomerAccountID", "CustomerDbKey")]
        public virtual DbKey CustomerID { get; set; }
        public virtual string Description { get; set; }
        public virtual string PostalName { get; set; }
        public virtual string AddressLine1 { get; set; }
        public virtual string AddressLine2 { get; set; }
        public virtual string AddressLine3 { get; set; }
        public virtual string AddressLine4 { get; set; }
        public virtual string City { get; set; }
        public virtual string County { get; set; }
        public virtual string PostCode { get; set; }
        public virtual string Contact { get; set; }
        public virtual string TelephoneNo { get; set; }
        public virtual string FaxNo { get; set; }
        public virtual string EmailAddress { get; set; }
        public virtual string TaxNo { get; set; }
        public virtual bool ThisIsDefaultAddress { get; set; }
        public virtual DbKey CountryCodeDbKey { get; set; }
        public virtual DbKey TaxCodeDbKey { get; set; }

        public virtual Customer Customer
        {
            get => Link<Customer>(CustomerID);
            set => CustomerID = Key(value);
        }

        public virtual CountryCode CountryCode
        {
            get => Link<CountryCode>(CountryCodeDbKey);
            set => CountryCodeDbKey = Key(value);
        }

        public virtual CountryCode AddressCountryCode
        {
            get => CountryCode;
            set => CountryCode = value;
        }

        public virtual TaxCode TaxCode
        {
            get => Link<TaxCode>(TaxCodeDbKey);
            set => TaxCodeDbKey = Key(value);
        }
    }

    public partial class CustDeliveryAddresses : PersistentObjectCollection<CustDeliveryAddress>
    {
    }

    /// <summary>A customer's own code for a stock item.</summary>
    [PersistentObject(TableName = "SOPCustomerCode")]
    public partial class PersistentCustomerCode : PersistableBusinessObject
    {
        [Alias("SLCustomerAccountID")]
        public virtual DbKey CustomerDbKey { get; set; }
        [Alias("ItemID")]
        public virtual DbKey StockItemDbKey { get; set; }
        public virtual string CustomerStockCode { get; set; }
    }

    public partial class CustomerCode : PersistentCustomerCode
    {
        public virtual string Description { get; set; }
        public virtual decimal Price { get; set; }
        public virtual bool OverrideSOPrice { get; set; }
        public virtual StockItem StockItem => Link<StockItem>(StockItemDbKey);
    }

    public partial class CustomerCodes : PersistentObjectCollection<CustomerCode>
    {
    }

    /// <summary>An invoice or credit note made from a sales document.</summary>
    public partial class SOPInvoiceCredit : PersistentSOPInvoiceCredit
    {
        [Alias("InvoiceCreditNo")]
        public virtual string DocumentNo { get; set; }
        public virtual DateTime DocumentDate { get; set; }
        [Alias("SOPInvoiceCreditTypeID")]
        public virtual SOPInvoiceCreditTypeEnum InvoiceCreditType { get; set; }
        [Alias("SLCustomerAccountID")]
        public virtual DbKey CustomerDbKey { get; set; }
        public virtual string CustomerReference { get; set; }
        public virtual string CustomerName { get; set; }
        public virtual decimal InvoicedGrossValue { get; set; }
        public virtual DocumentStatusEnum DocumentStatus { get; set; }
        public virtual DbKey SOPOrderReturnDbKey { get; set; }
        public virtual long URN { get; set; }
        public virtual LedgerNumberEnum Source { get; set; } = LedgerNumberEnum.SOP;
        public virtual bool Printed { get; set; }
        public virtual DbKey SYSDocumentLayoutVersionID { get; set; }

        public virtual Customer Customer => Link<Customer>(CustomerDbKey);

        /// <summary>Invoices a document: the invoice record with the next number, and its
        /// posting to the sales ledger.</summary>
        internal static SOPInvoiceCredit Invoice(SOPOrderReturn document, SOPInvoiceCreditTypeEnum type)
        {
            var credit = type == SOPInvoiceCreditTypeEnum.EnumSOPInvoiceCreditTypeCreditNote;
            var customer = document.Customer;
            var record = new SOPInvoiceCredit
            {
                DocumentNo = document is SOPInvoiceOrder ? document.DocumentNo : DataStore.Next(credit ? "SOPCreditNoteNo" : "SOPInvoiceNo").ToString("0000000000"),
                DocumentDate = document.DocumentDate, InvoiceCreditType = type, CustomerDbKey = Key(customer),
                CustomerReference = customer.Reference, CustomerName = customer.Name, InvoicedGrossValue = document.TotalGrossValue,
                DocumentStatus = DocumentStatusEnum.Posted, SOPOrderReturnDbKey = Key(document),
            };
            TradeLedger.TradingNotificationInstrument instrument = credit ? (TradeLedger.TradingNotificationInstrument)new SalesCreditNoteInstrument() : new SalesInvoiceInstrument();
            instrument.Trader = customer;
            instrument.InstrumentNo = record.DocumentNo;
            instrument.SecondReferenceNo = document.DocumentNo;
            instrument.InstrumentDate = document.DocumentDate;
            foreach (var line in document.Lines.Cast<SOPOrderReturnLine>().Where(l => l.LineType != LineTypeEnum.Comment))
            {
                var item = instrument.NominalAnalysisItems.AddNew();
                item.NominalSpecification = line.NominalSpecification;
                item.Amount = line.LineTotalValue;
                item.Narrative = line.ItemDescription;
            }
            var discount = document.SubtotalDiscountValue;
            if (discount != 0 && instrument.NominalAnalysisItems.Count > 0) instrument.NominalAnalysisItems[0].Amount -= discount;
            instrument.NetValue = document.TotalNetValue;
            instrument.TaxValue = document.TotalTaxValue;
            // The document's tax goes to one tax analysis line of the account's tax code.
            instrument.TaxAnalysisItems.Clear();
            var tax = instrument.TaxAnalysisItems.AddNew();
            tax.TaxCode = customer.DefaultTaxCode; tax.Goods = document.TotalNetValue; tax.TaxAmount = document.TotalTaxValue;
            instrument.Update();
            record.URN = instrument.PostingReference.URN;
            record.Update();
            foreach (var line in document.Lines.Cast<SOPOrderReturnLine>())
            {
                new PersistentSOPInvoiceCreditLine
                {
                    SOPInvoiceCreditID = Key(record), SOPOrderReturnLineID = Key(line), ItemCode = line.ItemCode, ItemDescription = line.ItemDescription,
                    InvoiceCreditQuantity = line.LineQuantity, LineTotalValue = line.LineTotalValue, LineTaxValue = line.LineTaxValue,
                }.Update();
                line.InvoiceCreditQuantity = line.LineQuantity;
                line.IsComplete = true;
                line.Update();
            }
            document.InvoiceCreditStatus = DocumentProgressStatusEnum.Complete;
            document.DocumentStatus = DocumentStatusEnum.Completed;
            document.Update();
            return record;
        }
    }

    public partial class SOPInvoiceCredits : PersistentObjectCollection<SOPInvoiceCredit>
    {
    }

    /// <summary>Posts a held invoice.</summary>
    public partial class SOPInvoiceOrderCoordinator
    {
        public SOPInvoiceOrder Invoice { get; set; }

        public void Post()
        {
            Invoice.DocumentStatus = DocumentStatusEnum.Live;
            Invoice.Post();
        }
    }

    public partial class ReportData
    {
        public bool IsReprint { get; set; }
    }

    /// <summary>The invoices and credit notes to print.</summary>
    public partial class SOPInvCredPreparedItem
    {
        public SOPInvCredPreparedItem(DbKey invoiceCreditId, SOPInvoiceCreditTypeEnum type)
        {
            InvoiceCreditID = invoiceCreditId;
            InvoiceCreditType = type;
            var record = ObjectStoreEngine.Get<SOPInvoiceCredit>(invoiceCreditId);
            SYSDocumentLayoutVersionID = LayoutFor(type == SOPInvoiceCreditTypeEnum.tSOPInvoice ? 1 : 5, record?.SYSDocumentLayoutVersionID);
        }

        public DbKey InvoiceCreditID { get; }
        public SOPInvoiceCreditTypeEnum InvoiceCreditType { get; }
        public DbKey SYSDocumentLayoutVersionID { get; }

        /// <summary>The given layout, or the default layout of the document type.</summary>
        internal static DbKey LayoutFor(int documentType, DbKey given)
        {
            if (given != null && !given.IsNull) return given;
            var layouts = new SYSDocumentLayoutVersions().Where(l => l.DocumentTypeID == documentType).ToList();
            return (layouts.FirstOrDefault(l => l.IsDefault) ?? layouts.FirstOrDefault())?.SYSDocumentLayoutVersionID ?? DbKey.Null;
        }
    }

    /// <summary>A printed invoice or credit note that can be printed again.</summary>
    [PersistentObject(TableName = "SOPInvoiceCredit")]
    public partial class SOPReprintInvCredItem : View
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "SOPInvoiceCreditID")]
        public virtual DbKey InvoiceCreditID => PrimaryKey.GetDbKey();
        [Alias("InvoiceCreditNo")]
        public virtual string DocumentNo { get; set; }
        public virtual SOPInvoiceCreditTypeEnum InvoiceCreditType { get; set; }
    }

    public partial class SOPReprintInvCredItems : PersistentObjectCollection<SOPReprintInvCredItem>
    {
    }

    public partial class SOPInvCredPreparedItems : List<SOPInvCredPreparedItem>
    {
        public new SOPInvCredPreparedItem First => Count > 0 ? this[0] : null;
    }

    /// <summary>Locks on documents taken while they are printed.</summary>
    public partial class LockingCoordinator
    {
        public List<ConcurrencyLock> LockedItems { get; } = new List<ConcurrencyLock>();
        /// <summary>
        /// AllEntriesAreLocked is fixed at true and Lock (below) does nothing in this stub, so a
        /// check for locks that failed always passes. In Sage 200 the coordinator takes concurrency
        /// locks on the listed entries and can report that some of them could not be locked.
        /// </summary>
        public bool AllEntriesAreLocked => true;

        public ConcurrencyLock CreateConcurrencyLock(ConcurrencyLockKey key)
        {
            var l = new ConcurrencyLock { LockKey = key };
            LockedItems.Add(l);
            return l;
        }

        /// <summary>
        /// Lock does nothing in this stub, so the entries added by CreateConcurrencyLock are only
        /// listed and never actually locked, unlike Sage 200, where this call takes the locks.
        /// </summary>
        public void Lock() { }
        public void Clear() => LockedItems.Clear();
    }

    /// <summary>Prints invoices and credit notes and marks them printed.</summary>
    public partial class SOPInvoicingPrintCoordinator : IDisposable
    {
        public string DocumentNoFrom { get; set; }
        public string DocumentNoTo { get; set; }
        public List<SOPInvoiceCreditTypeEnum> InvoiceCreditTypeFilter { get; set; } = new List<SOPInvoiceCreditTypeEnum>();
        public LockingCoordinator LockingCoordinator { get; } = new LockingCoordinator();

        /// <summary>
        /// Populate does nothing in this stub, so DocumentNoFrom, DocumentNoTo and
        /// InvoiceCreditTypeFilter select nothing. In Sage 200 it fills the coordinator with the
        /// invoices and credit notes that match those criteria.
        /// </summary>
        public void Populate() { }

        /// <summary>Marks the locked invoices printed.</summary>
        public void UpdateLockedInvoicesPrintStatus()
        {
            foreach (var l in LockingCoordinator.LockedItems)
                if (long.TryParse(l.LockKey?.Value, out var id))
                {
                    var record = ObjectStoreEngine.Get<SOPInvoiceCredit>(id);
                    if (record == null) continue;
                    record.Printed = true;
                    record.Update();
                    // An invoice or credit note entered through Invoicing shows that it is printed.
                    var document = SOPInvoiceOrder.FetchInvoiceOrder(record.SOPOrderReturnDbKey);
                    if (document == null || (document.DocumentType != SOPDocumentTypeEnum.Invoice && document.DocumentType != SOPDocumentTypeEnum.CreditNote)) continue;
                    document.DocumentStatus = DocumentStatusEnum.EnumDocumentStatusPrinted;
                    document.Update();
                }
        }

        public void Dispose() { }
    }

    /// <summary>Prepares invoices (or reprints) of a range of orders for printing.</summary>
    public partial class SOPPrintInvCredCoordinator : SOPInvoicingPrintCoordinator
    {
        public string OrderNumberFrom { get; set; }
        public string OrderNumberTo { get; set; }
        public bool DoPrintInvoices { get; set; }
        public SOPOrderAndReturnItems FilteredOrderList { get; } = new SOPOrderAndReturnItems();
        public SOPInvCredPreparedItems PreparedItems { get; } = new SOPInvCredPreparedItems();
        public SOPInvCredPreparedItems PreparedReprintItems { get; } = new SOPInvCredPreparedItems();

        public void ClearCriteria()
        {
            FilteredOrderList.Clear();
            PreparedItems.Clear();
        }

        /// <summary>Lists the orders in the number range that are ready to invoice.</summary>
        public void ApplyFilters()
        {
            FilteredOrderList.Clear();
            foreach (var o in new SOPOrders())
            {
                if (!InRange(o.DocumentNo, OrderNumberFrom, OrderNumberTo)) continue;
                FilteredOrderList.Add(new SOPOrderAndReturnItem(o));
            }
        }

        /// <summary>Invoices the listed orders and prepares the invoices to print.</summary>
        public void PrepareInvoiceCreditsToPrint(bool reprint)
        {
            foreach (SOPOrderAndReturnItem item in FilteredOrderList)
            {
                var order = item.Order;
                if (order.InvoiceCreditStatus != DocumentProgressStatusEnum.Complete) SOPInvoiceCredit.Invoice(order, SOPInvoiceCreditTypeEnum.tSOPInvoice);
                foreach (var credit in new SOPInvoiceCredits().Where(c => c.SOPOrderReturnDbKey == order.SOPOrderReturn))
                    PreparedItems.Add(new SOPInvCredPreparedItem(credit.SOPInvoiceCredit, credit.InvoiceCreditType));
            }
        }

        public void PopulateReprintItems(List<SOPReprintInvCredItem> items)
        {
            foreach (var i in items) PreparedReprintItems.Add(new SOPInvCredPreparedItem(i.InvoiceCreditID, i.InvoiceCreditType));
        }

        private static bool InRange(string no, string from, string to) =>
            (string.IsNullOrEmpty(from) || string.CompareOrdinal(no, from) >= 0) && (string.IsNullOrEmpty(to) || string.CompareOrdinal(no, to) <= 0);
    }

    /// <summary>The orders a coordinator's filters found (untyped, as its callers read them
    /// both as items and as order views).</summary>
    public partial class SOPOrderAndReturnItems : ArrayList
    {
        public bool IsEmpty => Count == 0;
    }

    /// <summary>An order listed for printing, seen through the order view.</summary>
    public partial class SOPOrderAndReturnItem : Views.SOPOrderItemView
    {
        public SOPOrderAndReturnItem() { }

        internal SOPOrderAndReturnItem(SOPOrderReturn order)
        {
            Order = order;
            Read(order.PrimaryKey.GetDbKey());
        }

        internal SOPOrderReturn Order { get; }
    }

    /// <summary>Shows an invoice or credit note with the document it came from.</summary>
    public partial class ViewInvoiceCreditCoordinator
    {
        public SOPOrderReturn SOPOrderReturn { get; private set; }
        public void Populate(SOPInvoiceCredit invoiceCredit) => SOPOrderReturn = ObjectStoreEngine.Get<SOPOrderReturn>(invoiceCredit.SOPOrderReturnDbKey);
    }

    /// <summary>The project analysis of a sales order line.</summary>
    public partial class SOPOrderReturnLineCoordinator : IDisposable
    {
        private readonly List<SOPOrderReturnLine> _lines = new List<SOPOrderReturnLine>();

        public SOPOrderReturnLineCoordinator() { }
        internal SOPOrderReturnLineCoordinator(IEnumerable lines) { _lines.AddRange(lines.OfType<SOPOrderReturnLine>()); }

        public SOPOrderReturnLine OrderReturnLine
        {
            get => _lines.FirstOrDefault();
            set { _lines.Clear(); if (value != null) _lines.Add(value); }
        }

        public ProjectCosting.PCProjectItem Project
        {
            get => ObjectStoreEngine.Get<ProjectCosting.PCProjectItem>(OrderReturnLine?.ProjectDbKey) ?? new ProjectCosting.PCProjectItem();
            set { foreach (var l in _lines) l.ProjectDbKey = value?.PrimaryKey.GetDbKey(); }
        }

        public ProjectCosting.PCProjectCostItem CostProjectCostItem
        {
            get => ObjectStoreEngine.Get<ProjectCosting.PCProjectCostItem>(OrderReturnLine?.ProjectItemDbKey) ?? new ProjectCosting.PCProjectCostItem();
            set { foreach (var l in _lines) l.ProjectItemDbKey = value?.PrimaryKey.GetDbKey(); }
        }

        public ProjectCosting.PCProjectCostItem RevenueProjectCostItem
        {
            get => ObjectStoreEngine.Get<ProjectCosting.PCProjectCostItem>(OrderReturnLine?.RevenueProjectItemDbKey) ?? new ProjectCosting.PCProjectCostItem();
            set { foreach (var l in _lines) l.RevenueProjectItemDbKey = value?.PrimaryKey.GetDbKey(); }
        }

        public bool IsLineCostType => OrderReturnLine?.SOPOrderReturn?.DocumentType == SOPDocumentTypeEnum.SOPReturn;

        public void Dispose()
        {
        }
    }

    public partial class SOPOrderReturnLineCoordinatorFactory : ObjectFactory<SOPOrderReturnLineCoordinatorFactory, SOPOrderReturnLineCoordinator>
    {
        public virtual SOPOrderReturnLineCoordinator CreateNew(IEnumerable lines) => new SOPOrderReturnLineCoordinator(lines);
        public virtual SOPOrderReturnLineCoordinator CreateNew(SOPOrderReturnLine line) => new SOPOrderReturnLineCoordinator(new[] { line });
    }

    /// <summary>Raises purchase orders for the back-to-back lines of sales orders.</summary>
    public partial class SOPBackToBackCoordinator
    {
        public List<SOPOrder> SOPOrdersForGeneration { get; } = new List<SOPOrder>();

        public void GenerateOrders()
        {
            foreach (var order in SOPOrdersForGeneration)
                foreach (var line in order.Lines.OfType<SOPStandardItemLine>().Where(l => l.FulfilmentMethod == SOPOrderFulfilmentMethodEnum.BackToBack))
                {
                    var supplier = line.Item?.Suppliers.FirstOrDefault(s => s.Preferred) ?? line.Item?.Suppliers.FirstOrDefault();
                    if (supplier == null) throw new SageAccountingException("The item " + line.ItemCode + " has no supplier to order from.");
                    // A line fulfilled from a supplier holds no warehouse: the goods come into the item's first.
                    var wi = line.WarehouseItem ?? line.Item?.Locations.Cast<BinItem>().FirstOrDefault()?.WarehouseItem;
                    var po = new POP.POPOrder { Supplier = supplier.Supplier, WarehouseDbKey = wi?.WarehouseDbKey, DocumentDate = DateTime.Today };
                    var pl = new POP.POPStandardItemLine { Item = line.Item, LineQuantity = line.LineQuantity, UnitBuyingPrice = supplier.ListPrice, WarehouseItem = wi };
                    pl.NominalSpecification = line.NominalSpecification;
                    po.Lines.Add(pl);
                    po.Post();
                }
        }
    }
}

namespace Sage.Accounting.SOP.Views
{
    /// <summary>A sales document as the lists show it.</summary>
    [PersistentObject(TableName = "SOPOrderReturn")]
    public partial class SOPOrderItemView : View
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "SOPOrderReturnID")]
        public virtual DbKey SOPOrderReturn => PrimaryKey.GetDbKey();
        public virtual string DocumentNo { get; set; }
        public virtual DateTime DocumentDate { get; set; }
        [Alias("DocumentStatusID")]
        public virtual DocumentStatusEnum DocumentStatus { get; set; }
        [Alias("DocumentTypeID")]
        public virtual SOPDocumentTypeEnum DocumentType { get; set; }
        [Alias("SLCustomerAccountID")]
        public virtual DbKey CustomerDbKey { get; set; }
        public virtual string CustomerDocumentNo { get; set; }
        [MetaDataField(ColumnName = "TotalGrossValue")]
        public virtual decimal DocumentValue { get; set; }

        private Customer Customer => ObjectStoreEngine.Get<Customer>(CustomerDbKey);
        [Alias("CustomerAccountNumber")]
        public virtual string AccountReference => Customer?.Reference;
        public virtual string AccountName => Customer?.Name;
    }

    public partial class SOPOrderItemViews : PersistentObjectCollection<SOPOrderItemView>
    {
    }

    [PersistentObject(TableName = "SOPOrderReturnLine")]
    public partial class SOPOrderReturnItemView : View
    {
        public virtual DbKey SOPOrderReturnID { get; set; }
        public virtual string ItemCode { get; set; }
        private SOPOrderReturn Document => ObjectStoreEngine.Get<SOPOrderReturn>(SOPOrderReturnID);
        public virtual string AccountReference => Document?.Customer?.Reference;
        public virtual DateTime DocumentDate => Document?.DocumentDate ?? default(DateTime);
    }

    public partial class SOPOrderReturnItemViews : PersistentObjectCollection<SOPOrderReturnItemView>
    {
    }

    [PersistentObject(TableName = "SOPInvoiceCreditLine")]
    public partial class SOPOrderItemInvoiceItemView : View
    {
        public virtual DbKey SOPInvoiceCreditID { get; set; }
        public virtual DbKey SOPOrderReturnLineID { get; set; }
        private SOPInvoiceCredit Invoice => ObjectStoreEngine.Get<SOPInvoiceCredit>(SOPInvoiceCreditID);
        private SOPOrderReturnLine Line => ObjectStoreEngine.Get<SOPOrderReturnLine>(SOPOrderReturnLineID);
        public virtual string SOPInvoiceDocumentNo => Invoice?.DocumentNo;
        public virtual string DocumentNo => Line?.SOPOrderReturn?.DocumentNo;
        public virtual string AccountReference => Invoice?.CustomerReference;
    }

    public partial class SOPOrderItemInvoiceItemViews : PersistentObjectCollection<SOPOrderItemInvoiceItemView>
    {
    }

    [PersistentObject(TableName = "SYSAnalysisCodeMapping")]
    public partial class SOPCustAnalysisCodeMappingView : View
    {
        public virtual string EntityClassName { get; set; }
        public virtual string PropertyName { get; set; }
    }

    public partial class SOPCustAnalysisCodeMappingViews : PersistentObjectCollection<SOPCustAnalysisCodeMappingView>
    {
    }
}

namespace Sage.Accounting.SOP
{
    /// <summary>A sales order as the order lists show it.</summary>
    public partial class SOPOrderItem : Views.SOPOrderItemView
    {
        public virtual SOPOrder Order => ObjectStoreEngine.Get<SOPOrder>(SOPOrderReturn);
    }

    /// <summary>The sales orders (not quotes or returns) as the lists show them.</summary>
    public partial class SOPOrderItems : Views.SOPOrderItemViews
    {
        public SOPOrderItems() { Owner = new SOPOrderItem(); Query.Filters.Add(new Filter("DocumentType", SOPDocumentTypeEnum.SOPOrder)); }
    }

    public partial class SOPQuoteItem : Views.SOPOrderItemView
    {
        public virtual SOPQuote Quote => ObjectStoreEngine.Get<SOPQuote>(SOPOrderReturn);
    }

    public partial class SOPQuoteItems : Views.SOPOrderItemViews
    {
        public SOPQuoteItems() { Owner = new SOPQuoteItem(); Query.Filters.Add(new Filter("DocumentType", SOPDocumentTypeEnum.SalesQuote)); }
    }

    public partial class SOPReturnItems : Views.SOPOrderItemViews
    {
        public SOPReturnItems() { Query.Filters.Add(new Filter("DocumentType", SOPDocumentTypeEnum.SOPReturn)); }
    }

    /// <summary>The invoices and credit notes as the lists show them.</summary>
    public partial class InvoiceViews : PersistentObjectCollection<Sage.MMS.View.Data.Invoicing.InvoiceView>
    {
    }
}
