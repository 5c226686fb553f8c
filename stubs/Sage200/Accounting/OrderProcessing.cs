// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.OrderProcessing - what sales
// and purchase documents share: the header (number, dates, status, values, analysis codes) and
// the lines (item, quantity, price, discount, tax, nominal account), and how their values are
// calculated. SOP and POP documents derive from these.
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Stock;
using Sage.Accounting.TaxModule;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Accounting.OrderProcessing
{
    // The names the built code uses; the code reads a status back by its name (Enum.GetName, less
    // "EnumDocumentStatus"), and with these names Mono gives EnumDocumentStatusLive for a live document.
    public enum DocumentStatusEnum
    {
        Live = 0, EnumDocumentStatusLive = 0, Active = 0,
        OnHold = 1, EnumDocumentStatusOnHold = 1, Held = 1,
        Completed = 2, EnumDocumentStatusComplete = 2, EnumDocumentStatusCompleted = 2, FullyInvoiced = 2, Posted = 2,
        EnumDocumentStatusCancelled = 3, EnumDocumentStatusPrinted = 4, DontProcess = 5, CustomerPayment = 6,
    }

    public enum LineTypeEnum
    {
        EnumLineTypeStandard = 0, Standard = 0, StandardItem = 0,
        EnumLineTypeFreeText = 1, FreeText = 1,
        EnumLineTypeCharge = 2, AdditionalCharge = 2,
        EnumLineTypeComment = 3, Comment = 3,
    }

    public enum TradeLineStatusEnum { NotReceived = 0, NotProcessed = 0, Partial = 1, Complete = 2 }

    /// <summary>How far a document has been allocated, despatched or invoiced.</summary>
    public enum DocumentProgressStatusEnum { None = 0, Partial = 1, Complete = 2 }

    /// <summary>The header of a sales or purchase document.</summary>
    public abstract partial class TradeDocument : PersistableBusinessObject, IAnalysisCodedEntity
    {
        [Alias("InvoiceCreditNo")]
        public virtual string DocumentNo { get; set; }
        public virtual DateTime DocumentDate { get; set; } = DateTime.Today;
        [Alias("DocumentStatusID")]
        public virtual DocumentStatusEnum DocumentStatus { get; set; }
        public virtual string DocumentCreatedBy { get; set; }
        public virtual decimal ExchangeRate { get; set; } = 1m;
        public virtual DateTime RequestedDeliveryDate { get; set; }
        public virtual DateTime PromisedDeliveryDate { get; set; }
        public virtual short SettlementDiscountDays { get; set; }
        public virtual decimal SettlementDiscPercent { get; set; }
        public virtual decimal DocumentDiscountPercent { get; set; }
        public virtual decimal SubtotalGoodsValue { get; set; }
        public virtual decimal SubtotalDiscountValue { get; set; }
        public virtual decimal TotalNetValue { get; set; }
        public virtual decimal TotalTaxValue { get; set; }
        public virtual decimal TotalGrossValue { get; set; }
        [Alias("WarehouseID")]
        public virtual DbKey WarehouseDbKey { get; set; }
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
        public virtual bool SpareBit1 { get; set; }
        public virtual bool SpareBit2 { get; set; }
        public virtual bool SpareBit3 { get; set; }
        public virtual DateTime SpareDate1 { get; set; }
        public virtual DateTime SpareDate2 { get; set; }
        public virtual DateTime SpareDate3 { get; set; }
        public virtual decimal SpareNumber1 { get; set; }
        public virtual decimal SpareNumber2 { get; set; }
        public virtual decimal SpareNumber3 { get; set; }
        public virtual string SpareText1 { get; set; }
        public virtual string SpareText2 { get; set; }
        public virtual string SpareText3 { get; set; }

        public virtual decimal DocumentDiscountPercentValue
        {
            get => DocumentDiscountPercent;
            set => DocumentDiscountPercent = value;
        }

        public virtual decimal DocumentDiscountValue => SubtotalDiscountValue;
        public virtual decimal TotalGrossValueIncSett => TotalGrossValue - Math.Round(TotalGrossValue * SettlementDiscPercent / 100m, 2);
        public virtual bool IsNewOrder => IsNew;

        public virtual Warehouse Warehouse
        {
            get => Link<Warehouse>(WarehouseDbKey);
            set => WarehouseDbKey = Key(value);
        }

        /// <summary>The document's lines.</summary>
        internal abstract IEnumerable<TradeDocumentLine> DocumentLines { get; }

        /// <summary>The counter new document numbers come from.</summary>
        internal abstract string NumberCounter { get; }

        /// <summary>Whether the company numbers new documents itself.</summary>
        internal abstract bool AutoNumber { get; }

        public virtual string GetAnalysisValueByPropertyName(string propertyName) => AnalysisCoding.Get(this, propertyName);
        public virtual void SetAnalysisFieldValueByPropertyName(string propertyName, string value) => AnalysisCoding.Set(this, propertyName, value);
        public virtual bool SetAnalysisValueByPropertyName(string propertyName, string value) => AnalysisCoding.Set(this, propertyName, value);
        public virtual void ValidateAnalysisCodeValue(string propertyName) => AnalysisCoding.Validate(this, propertyName);
        public virtual void ValidateAllAnalysisCodeValues() => AnalysisCoding.ValidateAll(this);

        /// <summary>Works out the lines' and the document's values.</summary>
        public virtual void CalculateValues()
        {
            foreach (var l in DocumentLines) l.RecalculateValues();
            SubtotalGoodsValue = DocumentLines.Sum(l => l.LineTotalValue);
            SubtotalDiscountValue = Math.Round(SubtotalGoodsValue * DocumentDiscountPercent / 100m, 2);
            TotalNetValue = SubtotalGoodsValue - SubtotalDiscountValue;
            var tax = DocumentLines.Sum(l => l.LineTaxValue);
            TotalTaxValue = SubtotalGoodsValue == 0 ? tax : Math.Round(tax * TotalNetValue / SubtotalGoodsValue, 2);
            TotalGrossValue = TotalNetValue + TotalTaxValue;
        }

        /// <summary>Saves the document and its lines; a new document gets the next number.</summary>
        public virtual void Post()
        {
            CalculateValues();
            if (string.IsNullOrWhiteSpace(DocumentNo) || (DocumentNo.StartsWith("TMP") && AutoNumber))
                DocumentNo = DataStore.Next(NumberCounter).ToString("0000000000");
            if (string.IsNullOrWhiteSpace(DocumentCreatedBy)) DocumentCreatedBy = Application.ActiveUserName;
            foreach (var l in DocumentLines) l.CheckLine();
            Update();
        }

        public virtual void Post(bool keepCancelledLines) => Post();
        public virtual void Post(bool keepCancelledLines, bool allocate) => Post();

        /// <summary>Confirms the document: it is made live and its values and lines are worked
        /// out and checked; Post saves it.</summary>
        public virtual void Confirm()
        {
            if (DocumentStatus == DocumentStatusEnum.OnHold) DocumentStatus = DocumentStatusEnum.Live;
            CalculateValues();
            foreach (var l in DocumentLines) l.CheckLine();
        }

        public virtual void Confirm(bool keepCancelledLines) => Confirm();
        public virtual void Confirm(bool keepCancelledLines, bool allocate) => Confirm();

        /// <summary>Cancels the document.</summary>
        public virtual void Cancel()
        {
            DocumentStatus = DocumentStatusEnum.EnumDocumentStatusCancelled;
            Update();
        }
    }

    /// <summary>A line of a sales or purchase document.</summary>
    public abstract partial class TradeDocumentLine : PersistableBusinessObject, IAnalysisCodedEntity
    {
        public virtual LineTypeEnum LineType { get; set; }
        public virtual int PrintSequenceNumber { get; set; }
        public virtual string ItemCode { get; set; }
        public virtual string ItemDescription { get; set; }
        [Alias("Item")]
        public virtual DbKey ItemID { get; set; }
        public virtual decimal LineQuantity { get; set; }
        public virtual decimal UnitDiscountPercent { get; set; }
        public virtual decimal UnitDiscountValue { get; set; }
        public virtual decimal LineTotalValue { get; set; }
        public virtual decimal LineTaxValue { get; set; }
        [Alias("SYSTaxRateID")]
        public virtual DbKey TaxCodeDbKey { get; set; }
        public virtual string NominalAccountRef { get; set; }
        public virtual string NominalCostCentre { get; set; }
        public virtual string NominalDepartment { get; set; }
        public virtual DateTime RequestedDeliveryDate { get; set; }
        public virtual string PricingUnitDescription { get; set; }
        public virtual DbKey WarehouseItemDbKey { get; set; }
        public virtual DbKey StoredChargeDbKey { get; set; }
        [Alias("ProjectID")]
        public virtual DbKey ProjectDbKey { get; set; }
        [Alias("ProjectItemID")]
        public virtual DbKey ProjectItemDbKey { get; set; }
        public virtual DbKey RevenueProjectItemDbKey { get; set; }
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
        public virtual bool SpareBit1 { get; set; }
        public virtual bool SpareBit2 { get; set; }
        public virtual bool SpareBit3 { get; set; }
        public virtual DateTime SpareDate1 { get; set; }
        public virtual DateTime SpareDate2 { get; set; }
        public virtual DateTime SpareDate3 { get; set; }
        public virtual decimal SpareNumber1 { get; set; }
        public virtual decimal SpareNumber2 { get; set; }
        public virtual decimal SpareNumber3 { get; set; }
        public virtual string SpareText1 { get; set; }
        public virtual string SpareText2 { get; set; }
        public virtual string SpareText3 { get; set; }

        /// <summary>The price of one unit before discount.</summary>
        internal abstract decimal UnitPrice { get; }

        public virtual TaxCode TaxCode
        {
            get => Link<TaxCode>(TaxCodeDbKey);
            set => TaxCodeDbKey = Key(value);
        }

        public virtual NominalSpecification NominalSpecification
        {
            get => new NominalSpecification { Reference = NominalAccountRef, CostCentre = NominalCostCentre, Department = NominalDepartment };
            set
            {
                NominalAccountRef = value?.Reference;
                NominalCostCentre = value?.CostCentre;
                NominalDepartment = value?.Department;
            }
        }

        public virtual StockItem Item
        {
            get => Link<StockItem>(ItemID);
            set
            {
                ItemID = Key(value);
                if (value == null) return;
                ItemCode = value.Code;
                if (string.IsNullOrEmpty(ItemDescription)) ItemDescription = value.Name;
                if (TaxCodeDbKey == null || TaxCodeDbKey.IsNull) TaxCodeDbKey = value.TaxCodeDbKey;
                // The item's first warehouse, until the caller names another (quotations name none).
                if (WarehouseItemDbKey == null || WarehouseItemDbKey.IsNull) WarehouseItem = value.Locations.Cast<BinItem>().FirstOrDefault()?.WarehouseItem;
                if (string.IsNullOrEmpty(NominalAccountRef))
                    NominalSpecification = value.NominalCodes[Sage.Accounting.Stock.NominalUsageTypeEnum.Revenue]?.NominalCode?.NominalSpecification;
            }
        }

        public virtual WarehouseItem WarehouseItem
        {
            get => Link<WarehouseItem>(WarehouseItemDbKey);
            set => WarehouseItemDbKey = Key(value);
        }

        public virtual string GetAnalysisValueByPropertyName(string propertyName) => AnalysisCoding.Get(this, propertyName);
        public virtual void SetAnalysisFieldValueByPropertyName(string propertyName, string value) => AnalysisCoding.Set(this, propertyName, value);
        public virtual bool SetAnalysisValueByPropertyName(string propertyName, string value) => AnalysisCoding.Set(this, propertyName, value);
        public virtual void ValidateAnalysisCodeValue(string propertyName) => AnalysisCoding.Validate(this, propertyName);
        public virtual void ValidateAllAnalysisCodeValues() => AnalysisCoding.ValidateAll(this);

        /// <summary>Works out the line's net and tax values.</summary>
        public virtual void RecalculateValues()
        {
            if (LineType == LineTypeEnum.Comment) return;
            if (UnitDiscountPercent != 0) UnitDiscountValue = Math.Round(UnitPrice * UnitDiscountPercent / 100m, 2);
            LineTotalValue = Math.Round(LineQuantity * (UnitPrice - UnitDiscountValue), 2);
            LineTaxValue = Math.Round(LineTotalValue * (TaxCode?.Rate ?? 0m) / 100m, 2);
        }

        /// <summary>Checks the line before its document is saved.</summary>
        internal virtual void CheckLine()
        {
            if (LineType == LineTypeEnum.Standard && (ItemID == null || ItemID.IsNull))
                throw new SageAccountingException("A stock item must be given for line " + ItemCode + ".");
        }

        public virtual void Post() => Update();
        public virtual void Post(bool keepCancelledLines) => Update();
        public virtual void Confirm() => Update();
        public virtual void DiscardChanges() => Discard();
    }
}
