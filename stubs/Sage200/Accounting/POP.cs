// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.POP - purchase orders and
// returns with their lines (saved with the next document number, quantities put on order in the
// warehouse's bins), additional charges and settings.
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.Stock;
using Sage.Accounting.SystemManager;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Accounting
{
    [PersistentObject(TableName = "POPOrderReturn")]
    public abstract partial class PersistentPOPOrderReturn : TradeDocument
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "POPOrderReturnID")]
        [Alias("POPOrderReturnDbKey", "Key_POPOrderReturns_POPOrderReturnID")]
        public virtual DbKey POPOrderReturn => PrimaryKey.GetDbKey();
    }

    /// <summary>A line of a purchase document.</summary>
    [PersistentObject(TableName = "POPOrderReturnLine")]
    public partial class PersistentPOPOrderReturnLine : TradeDocumentLine
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "POPOrderReturnLineID")]
        [Alias("POPOrderReturnLineDbKey")]
        public virtual DbKey POPOrderReturnLine => PrimaryKey.GetDbKey();

        [Alias("POPOrderReturnDbKey")]
        public virtual DbKey POPOrderReturnID { get; set; }
        public virtual decimal UnitBuyingPrice { get; set; }
        public virtual decimal ChargeValue { get; set; }
        public virtual decimal ReceiptReturnQuantity { get; set; }
        public virtual TradeLineStatusEnum ReceiptReturnStatus { get; set; }
        public virtual string BuyingUnitDescription { get; set; }
        public virtual string SupplierPartRef { get; set; }
        public virtual bool ShowOnSupplierDocs { get; set; } = true;
        public virtual POP.POPConfirmationIntentEnum ConfirmationIntentType { get; set; }
        public virtual LandedCostsTypeEnum LandedCostsType { get; set; }
        public virtual decimal LandedCostsValue { get; set; }
        public virtual DbKey BuyingUnitDbKey { get; set; }
        public virtual DbKey PricingUnitDbKey { get; set; }

        internal override decimal UnitPrice => LineType == LineTypeEnum.EnumLineTypeCharge ? ChargeValue : UnitBuyingPrice;
    }
}

namespace Sage.Accounting.POP
{
    public enum POPAuthorisationStatusEnum { NotRequired = 0, EnumPOPAuthorisationStatusAuthorised = 1, asAuthorised = 1, Pending = 2 }
    public enum POPConfirmationIntentEnum { NoConfirmation = 0, Confirm = 1, ConfirmOnReceipt = 2 }
    public enum POPDocumentTypeEnum { EnumPOPDocumentTypeOrder = 0, Order = 0, dtDocument = 0, Return = 1 }

    /// <summary>A purchase order or return.</summary>
    public partial class POPOrderReturn : PersistentPOPOrderReturn
    {
        private POPOrderReturnLines _lines;
        private PersistentObjectCollection<POPDocDelAddress> _address;

        [Alias("DocumentTypeID")]
        public virtual POPDocumentTypeEnum DocumentType { get; set; }
        [Alias("PLSupplierAccountID", "SupplierID")]
        public virtual DbKey SupplierDbKey { get; set; }
        public virtual string SupplierDocumentNo { get; set; }
        public virtual string DocumentOriginatorName { get; set; }
        public virtual POPAuthorisationStatusEnum AuthorisationStatus { get; set; }
        public virtual string ExternalReference { get; set; }

        public virtual Supplier Supplier
        {
            get => Link<Supplier>(SupplierDbKey);
            set
            {
                SupplierDbKey = Key(value);
                if (value != null && IsNew)
                {
                    SettlementDiscPercent = value.EarlySettlementDiscountPercent;
                    SettlementDiscountDays = value.EarlySettlementDiscountDays;
                }
            }
        }

        public virtual POPOrderReturnLines Lines => ChildList(ref _lines, "POPOrderReturnID");
        public virtual POPDocDelAddress POPDocDelAddress => OneChild(ref _address, "POPOrderReturnID");
        public virtual POPLedger POPLedger => new POPLedger();

        internal override IEnumerable<TradeDocumentLine> DocumentLines => Lines.Cast<TradeDocumentLine>();
        internal override string NumberCounter => DocumentType == POPDocumentTypeEnum.Return ? "POPReturnNo" : "POPOrderNo";
        internal override bool AutoNumber => POPLedger.Setting.AutoGenOrderReturnNos;

        protected internal override Type ConcreteType(IDictionary<string, object> row)
        {
            row.TryGetValue("DocumentType", out var t);
            return (POPDocumentTypeEnum)Convert.ToInt32(t ?? 0) == POPDocumentTypeEnum.Return ? typeof(POPReturn) : typeof(POPOrder);
        }

        /// <summary>Checks the supplier, then saves the document; new stock lines go on order.</summary>
        public override void Post()
        {
            if (Supplier == null) throw new Ex20235Exception("A supplier must be given.");
            var newLines = Lines.OfType<POPStandardItemLine>().Where(l => l.IsNew).ToList();
            base.Post();
            if (DocumentType != POPDocumentTypeEnum.EnumPOPDocumentTypeOrder) return;
            foreach (var l in newLines)
            {
                var bin = l.WarehouseItem?.Bins.OrderBy(b => b.AllocationPriority).FirstOrDefault();
                if (bin == null) continue;
                bin.QuantityOnPOPOrder += l.LineQuantity;
                bin.Update();
            }
        }
    }

    public partial class POPOrder : POPOrderReturn
    {
        public POPOrder() { DocumentType = POPDocumentTypeEnum.EnumPOPDocumentTypeOrder; }
    }

    public partial class POPReturn : POPOrderReturn
    {
        public POPReturn() { DocumentType = POPDocumentTypeEnum.Return; }
    }

    public partial class POPOrders : PersistentObjectCollection<POPOrder>
    {
    }

    public partial class POPReturns : PersistentObjectCollection<POPReturn>
    {
    }

    [PersistentObject(TableName = "POPDocDelAddress")]
    public partial class POPDocDelAddress : PersistableBusinessObject
    {
        public virtual DbKey POPOrderReturnID { get; set; }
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

        public virtual Sage.Accounting.TaxModule.TaxCode TaxCode
        {
            get => Link<Sage.Accounting.TaxModule.TaxCode>(TaxCodeDbKey);
            set => TaxCodeDbKey = Key(value);
        }
    }

    /// <summary>A line of a purchase document.</summary>
    public partial class POPOrderReturnLine : PersistentPOPOrderReturnLine
    {
        private POPOrderReturn _parent;
        private List<RequestedDeliveryDate> _dates;

        public virtual POPOrderReturn POPOrderReturn
        {
            get => _parent ?? (_parent = Link<POPOrderReturn>(POPOrderReturnID));
            set
            {
                _parent = value;
                POPOrderReturnID = Key(value);
                if (value != null && !value.Lines.Contains(this)) value.Lines.Add(this);
            }
        }

        public virtual List<RequestedDeliveryDate> RequestedDeliveryDates =>
            _dates ?? (_dates = new List<RequestedDeliveryDate> { new RequestedDeliveryDate { DeliveryDate = RequestedDeliveryDate, Quantity = LineQuantity } });

        protected internal override void OnAddedToParent(PersistentObject parent) => _parent = parent as POPOrderReturn;

        protected internal override Type ConcreteType(IDictionary<string, object> row)
        {
            row.TryGetValue("LineType", out var t);
            switch ((LineTypeEnum)Convert.ToInt32(t ?? 0))
            {
                case LineTypeEnum.FreeText: return typeof(POPFreeTextLine);
                case LineTypeEnum.AdditionalCharge: return typeof(POPAdditionalChargeLine);
                case LineTypeEnum.Comment: return typeof(POPCommentLine);
                default: return typeof(POPStandardItemLine);
            }
        }

        /// <summary>Takes the line off its document.</summary>
        public virtual void RemoveLine(bool keepAsCancelled, bool checkReceipts)
        {
            if (ReceiptReturnQuantity > 0)
                throw new LineHasBeenPartiallyReceivedException("The line " + ItemCode + " has been received and cannot be removed.");
            POPOrderReturn?.Lines.Remove(this);
        }

        public override void Post()
        {
            if (_parent != null && !_parent.Lines.Contains(this)) _parent.Lines.Add(this);
            if (_parent == null || _parent.IsStored)
            {
                if (_parent != null) POPOrderReturnID = Key(_parent);
                RecalculateValues();
                Update();
            }
        }

        public override void Post(bool keepCancelledLines) => Post();
    }

    public partial class POPOrderReturnLines : PersistentObjectCollection<POPOrderReturnLine>
    {
    }

    public partial class RequestedDeliveryDate
    {
        public DateTime DeliveryDate { get; set; }
        public decimal Quantity { get; set; }
    }

    public partial class POPStandardItemLine : POPOrderReturnLine
    {
        public POPStandardItemLine() { LineType = LineTypeEnum.EnumLineTypeStandard; }

        public virtual StockItemUnit BuyingUnit
        {
            get => Link<StockItemUnit>(BuyingUnitDbKey);
            set { BuyingUnitDbKey = Key(value); BuyingUnitDescription = value?.Unit?.Name; }
        }

        public virtual StockItemUnit PricingUnit
        {
            get => Link<StockItemUnit>(PricingUnitDbKey);
            set { PricingUnitDbKey = Key(value); PricingUnitDescription = value?.Unit?.Name; }
        }

        public virtual LandedCostsTerms LandedCostsValueTerms => new LandedCostsTerms(this);
        public new virtual LandedCostsTerms LandedCostsType => LandedCostsValueTerms;

        internal override void CheckLine()
        {
            base.CheckLine();
            if (WarehouseItemDbKey == null || WarehouseItemDbKey.IsNull)
                throw new Ex20301Exception("A warehouse must be given for line " + ItemCode + ".");
        }
    }

    /// <summary>How a line's landed costs are worked out.</summary>
    public partial class LandedCostsTerms
    {
        private readonly PersistentPOPOrderReturnLine _line;
        internal LandedCostsTerms(PersistentPOPOrderReturnLine line) { _line = line; }

        public LandedCostsTypeEnum LandedCostsType
        {
            get => _line.LandedCostsType;
            set => _line.LandedCostsType = value;
        }
    }

    public partial class POPFreeTextLine : POPOrderReturnLine
    {
        public POPFreeTextLine() { LineType = LineTypeEnum.EnumLineTypeFreeText; }
    }

    public partial class POPAdditionalChargeLine : POPOrderReturnLine
    {
        public POPAdditionalChargeLine() { LineType = LineTypeEnum.EnumLineTypeCharge; LineQuantity = 1; }

        public virtual POPAdditionalCharge StoredCharge
        {
            get => Link<POPAdditionalCharge>(StoredChargeDbKey);
            set
            {
                StoredChargeDbKey = Key(value);
                if (value == null) return;
                ItemCode = value.Code;
                ItemDescription = value.Name;
                NominalSpecification = value.NominalCode?.NominalSpecification ?? NominalSpecification;
            }
        }
    }

    public partial class POPCommentLine : POPOrderReturnLine
    {
        public POPCommentLine() { LineType = LineTypeEnum.EnumLineTypeComment; }
    }

    [PersistentObject(TableName = "POPAdditionalCharge")]
    public partial class POPAdditionalCharge : PersistableBusinessObject
    {
        public virtual string Code { get; set; }
        public virtual string Name { get; set; }
        public virtual DbKey NLNominalAccountID { get; set; }
        public virtual NominalLedger.NominalCode NominalCode => Link<NominalLedger.NominalCode>(NLNominalAccountID);
    }

    public partial class POPAdditionalCharges : PersistentObjectCollection<POPAdditionalCharge>
    {
    }

    [PersistentObject(TableName = "POPSetting")]
    public partial class POPSetting : PersistableBusinessObject
    {
        public virtual bool AutoGenOrderReturnNos { get; set; } = true;
        public virtual bool RecordCancelledOrdLines { get; set; }
        public virtual bool AmendAnalysisCodes { get; set; } = true;
        public virtual bool AmendHeaderAnalysisCodes { get; set; } = true;
        public virtual bool AmendNominalCodes { get; set; } = true;
        public virtual bool UserLogonAsOrderTaker { get; set; }
    }

    /// <summary>The purchase order processing module.</summary>
    public partial class POPLedger
    {
        public POPSetting Setting => Settings.Single<POPSetting>();
        public static POPLedger CreateNew() => new POPLedger();
    }

    /// <summary>A purchase document as the print lists show it.</summary>
    [PersistentObject(TableName = "POPOrderReturn")]
    public partial class POPPrintOrderItem : View
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "POPOrderReturnID")]
        public virtual DbKey POPOrderReturn => PrimaryKey.GetDbKey();
        public virtual string DocumentNo { get; set; }
        [Alias("DocumentTypeID")]
        public virtual POPDocumentTypeEnum DocumentType { get; set; }
    }

    public partial class POPPrintOrderReturnItems : PersistentObjectCollection<POPPrintOrderItem>
    {
    }

    /// <summary>The purchase orders as the lists show them.</summary>
    public partial class POPOrderItems : Views.POPOrderItemViews
    {
        public POPOrderItems() { Query.Filters.Add(new Filter("DocumentType", POPDocumentTypeEnum.EnumPOPDocumentTypeOrder)); }
    }

    public partial class POPReturnItems : Views.POPOrderItemViews
    {
        public POPReturnItems() { Query.Filters.Add(new Filter("DocumentType", POPDocumentTypeEnum.Return)); }
    }
}

namespace Sage.Accounting.POP.Views
{
    /// <summary>A purchase document as the lists show it.</summary>
    [PersistentObject(TableName = "POPOrderReturn")]
    public partial class POPOrderItemView : View
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "POPOrderReturnID")]
        public virtual DbKey POPOrderReturn => PrimaryKey.GetDbKey();
        public virtual string DocumentNo { get; set; }
        public virtual DateTime DocumentDate { get; set; }
        [Alias("DocumentStatusID")]
        public virtual DocumentStatusEnum DocumentStatus { get; set; }
        [Alias("DocumentTypeID")]
        public virtual POPDocumentTypeEnum DocumentType { get; set; }
        [Alias("PLSupplierAccountID")]
        public virtual DbKey SupplierDbKey { get; set; }
        public virtual string SupplierDocumentNo { get; set; }
        [MetaDataField(ColumnName = "TotalGrossValue")]
        public virtual decimal DocumentValue { get; set; }

        private Supplier Supplier => ObjectStoreEngine.Get<Supplier>(SupplierDbKey);
        [Alias("SupplierAccountNumber")]
        public virtual string AccountReference => Supplier?.Reference;
        public virtual string AccountName => Supplier?.Name;
        public virtual POPOrder Order => ObjectStoreEngine.Get<POPOrder>(POPOrderReturn);
    }

    public partial class POPOrderItemViews : PersistentObjectCollection<POPOrderItemView>
    {
    }

    public partial class PurchaseOrderViews : PersistentObjectCollection<Sage.MMS.View.Data.POP.PurchaseOrderView>
    {
    }
}
