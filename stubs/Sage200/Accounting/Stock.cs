// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.Stock - stock items, product
// groups, units, warehouses and bins with the quantities held, item suppliers and nominal codes,
// stock transfers between bins and allocation adjustments (each recorded as a stock transaction).
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions;
using Sage.Accounting.NominalLedger;
using Sage.Accounting.PriceBook;
using Sage.Accounting.SystemManager;
using Sage.Accounting.TaxModule;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Accounting
{
    [PersistentObject(TableName = "StockSetting")]
    public partial class PersistentStockSetting : PersistableBusinessObject
    {
        public virtual bool UseMultipleLocations { get; set; } = true;
        public virtual bool PostCOSForSOP { get; set; }
    }

    [PersistentObject(TableName = "StockItem")]
    public partial class PersistentStockItem : PersistableBusinessObject
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "ItemID")]
        [Alias("StockItemID", "ItemDbKey", "StockItemDbKey")]
        public virtual DbKey Item => PrimaryKey.GetDbKey();

        [Alias("StockCode", "ItemCode")]
        public virtual string Code { get; set; }
        public virtual string Name { get; set; }
        public virtual string Description { get; set; }
        public virtual string CommodityCode { get; set; }
        public virtual bool IsWEEEItem { get; set; }
        public virtual short StocktakeCyclePeriod { get; set; }
        public virtual bool SuppressNetMass { get; set; }
        public virtual bool UsesRCV { get; set; }
        public virtual bool UsesSupplementaryUnit { get; set; }
        public virtual decimal Weight { get; set; }
    }
}

namespace Sage.Accounting.Stock
{
    public enum StockItemStatusEnum { Active = 0, OnHold = 1, Inactive = 2 }
    public enum StockItemStatusDefaults { Active = 0 }
    public enum AutoGenerateOptionTypeEnum { None = 0, Off = 0, Batch = 1, Serial = 2 }
    public enum BOMItemTypeEnum
    {
        NormalStockItem = 0, EnumBOMItemTypeNormal = 0, Manufactured = 1, StockBOM = 2, EnumBOMItemTypeStocked = 2, Component = 4,
        Phantom = 3, BomItemTypePhantom = 3, EnumBOMItemTypePhantom = 3, EnumBOMItemTypeBuiltPhantom = 5,
    }
    public enum CostHeadingType { Stock = 0, Manual = 1 }
    public enum CostingMethodTypeEnum { Standard = 0, EnumCostingMethodTypeStandard = 0, Weighted = 1, FIFO = 2, NoStockControl = 3 }
    public enum LabelPrintingOptionTypeEnum { EnumLabelPrintingOptionTypeNone = 0, EnumLabelPrintingOptionTypeItem = 1, EnumLabelPrintingOptionTypeQuantity = 2 }
    public enum LandedCostsTypeEnum { None = 0, NotApplicable = 0, PerItem = 1, Value = 1, ValueBased = 1, Percent = 2, Percentage = 2, PercentageBased = 2 }
    public enum MrpReplenishmentRulesType { LotForLot = 0, MultipleOfGivenQty = 1 }
    public enum NominalUsageTypeEnum
    {
        Revenue = 0, NominalUsageTypeRevenue = 0, EnumNominalUsageTypeSales = 0, Stock = 1, NominalUsageTypeStock = 1,
        Issues = 2, NominalUsageTypeIssues = 2, AccruedReceipts = 3, NominalUsageTypeAccruedReceipts = 3,
    }
    public enum PricingSourceEnum { ListPrice = 0, EnumPricingSourceListPrice = 0, LastBuyingPrice = 1, EnumPricingSourceLastBuyingPrice = 1 }
    public enum SOPOrderFulfilmentMethodEnum { Stock = 0, DirectDelivery = 1, BackToBack = 2, EnumFulfilmentStock = Stock, EnumFulfilmentDirectDelivery = DirectDelivery, EnumFulfilmentBackToBack = BackToBack }
    public enum TimeUnitEnum { EnumTimeUnitDays = 0, EnumTimeUnitWeeks = 1, EnumTimeUnitMonths = 2 }
    public enum TraceableTypeEnum
    {
        None = 0, EnumTraceableTypeNone = 0, TRACEABLE_TYPE_NONTRACEABLE = 0,
        Batch = 1, EnumTraceableTypeBatch = 1, TRACEABLE_TYPE_BATCH = 1, Traceable = 1,
        Serial = 2, SerialNumber = 2, EnumTraceableTypeSerial = 2, TRACEABLE_TYPE_SERIAL = 2,
    }
    public static partial class LandedCostsTypeEnumExtensions
    {
        public static short ToInt16(this LandedCostsTypeEnum value, IFormatProvider provider) => (short)value;
    }

    public enum UnitTypeEnum { Base = 0, BaseUnit = 0, Stock = 1, StockUnit = 1, Additional = 2, SalesUnit = 3 }

    /// <summary>The stock item details that can be edited.</summary>
    public partial interface IStockItemEditable
    {
        CountryCode CountryOfOrigin { get; set; }
        StockItemSearchCatVals SearchCategories { get; }
    }

    public partial class StockItem : PersistentStockItem, IStockItemEditable
    {
        private WarehouseItems _warehouses;
        private BinItems _locations;
        private StockItemSuppliers _suppliers;
        private AlternativeItems _alternatives;
        private StockItemMemoNotes _memos;
        private StockItemNominalCodes _nominals;
        private StockItemSearchCatVals _categories;
        private StockItemUnits _units;
        private StockItemUnitUOMTypes _uoms;
        private StockItemPrices _prices;

        public static string CodeField => "Code";

        public virtual StockItemStatusEnum StockItemStatus { get; set; }
        [Alias("ProductGroupID", "ProductGroup")]
        public virtual DbKey ProductGroupDbKey { get; set; }
        [Alias("SYSTaxRateID")]
        public virtual DbKey TaxCodeDbKey { get; set; }
        public virtual DbKey CountryOfOriginDbKey { get; set; }
        public virtual DbKey STKAutoGenerateSeparatorDbKey { get; set; }
        public virtual string Barcode { get; set; }
        public virtual string PartNumber { get; set; }
        public virtual string Manufacturer { get; set; }
        public virtual string StockUnitName { get; set; }
        public virtual string BaseUnitName { get; set; }
        public virtual decimal StockMultOfBaseUnit { get; set; } = 1m;
        public virtual bool AllowDuplicateNumbers { get; set; }
        public virtual bool AllowSalesOrder { get; set; } = true;
        public virtual long AutoGenerateNextNumber { get; set; }
        public virtual AutoGenerateOptionTypeEnum AutoGenerateOptionType { get; set; }
        public virtual int AutoGeneratePadding { get; set; }
        public virtual string AutoGeneratePrefix { get; set; }
        public virtual decimal AverageBuyingPrice { get; set; }
        public virtual decimal StandardCost { get; set; }
        public virtual BOMItemTypeEnum BOMItemType { get; set; }
        public virtual string DefaultDespatchNoteComment { get; set; }
        public virtual string DefaultPickingListComment { get; set; }
        public virtual DateTime InactiveDate { get; set; }
        public virtual bool IncludeNosOnCountSheets { get; set; }
        public virtual LabelPrintingOptionTypeEnum LabelPrintingOptionType { get; set; }
        public virtual decimal LandedCostsPercentage { get; set; }
        public virtual decimal LandedCostsPerItem { get; set; }
        public virtual LandedCostsTypeEnum LandedCostsType { get; set; }
        public virtual bool RecordNosOnGoodsReceived { get; set; }
        public virtual bool SaleFromSingleBatch { get; set; }
        public virtual int ShelfLife { get; set; }
        public virtual TimeUnitEnum ShelfLifeType { get; set; }
        public virtual SOPOrderFulfilmentMethodEnum SOPOrderFulfilmentMethod { get; set; }
        public virtual decimal SupplementaryUnitConversionRatio { get; set; }
        public virtual bool UseDescriptionOnDocs { get; set; }
        public virtual bool UsesAlternativeRef { get; set; }
        public virtual bool UsesSellByDate { get; set; }
        public virtual bool UsesUseByDate { get; set; }
        public virtual TraceableTypeEnum TraceableType { get; set; }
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

        [Alias("StockItemStatusID", "StockItemStatusName")]
        public virtual int StockItemStatusID => (int)StockItemStatus;

        public virtual ProductGroup ProductGroup
        {
            // An item without a group answers an empty (unsaved) group, as linked objects do.
            get => Link<ProductGroup>(ProductGroupDbKey) ?? new ProductGroup();
            set => ProductGroupDbKey = Key(value);
        }

        public virtual TaxCode TaxCode
        {
            get => Link<TaxCode>(TaxCodeDbKey) ?? new TaxCode();
            set => TaxCodeDbKey = Key(value);
        }

        public virtual CountryCode CountryOfOrigin
        {
            get => Link<CountryCode>(CountryOfOriginDbKey);
            set => CountryOfOriginDbKey = Key(value);
        }

        public virtual STKAutoGenerateSeparator STKAutoGenerateSeparator
        {
            get => Link<STKAutoGenerateSeparator>(STKAutoGenerateSeparatorDbKey);
            set => STKAutoGenerateSeparatorDbKey = Key(value);
        }

        public virtual CostingMethodTypeEnum CostingMethod => ProductGroup.IsNull ? CostingMethodTypeEnum.Weighted : ProductGroup.CostingMethod;
        public virtual bool IsItemTraceable => TraceableType != TraceableTypeEnum.None;
        public virtual bool IsCompleteItem => !string.IsNullOrEmpty(Code) && !ProductGroup.IsNull;
        /// <summary>
        /// Fixed at false in this stub, so no item ever counts as used by a bill of materials,
        /// while in Sage 200 the property reports whether a bill of materials uses the item.
        /// </summary>
        public virtual bool IsInUseByBOM => false;
        public virtual bool IsDeletable => Holding.QuantityInStock == 0;
        public virtual decimal FreeStockQuantity => Holding.FreeStockAvailable;
        public virtual StockLedger StockLedger => new StockLedger();

        public virtual WarehouseItems Warehouses => ChildList(ref _warehouses, "ItemID");
        public virtual BinItems Locations => ChildList(ref _locations, "ItemID");
        public virtual StockItemSuppliers Suppliers => ChildList(ref _suppliers, "ItemID");
        public virtual AlternativeItems AlternativeItems => ChildList(ref _alternatives, "ItemID");
        public virtual StockItemMemoNotes MemoNotes => ChildList(ref _memos, "ItemID");

        // Links the demo company does not hold: always empty.
        public virtual MetaDataObjectCollection PCAnalysisFieldValues => new MetaDataObjectCollection();
        public virtual MetaDataObjectCollection POPStandardItemLinkArchs => new MetaDataObjectCollection();
        public virtual MetaDataObjectCollection POPStandardItemLinks => new MetaDataObjectCollection();
        public virtual MetaDataObjectCollection SOPPreReceiptAllocs => new MetaDataObjectCollection();
        public virtual MetaDataObjectCollection StockItemAverageCostHistories => new MetaDataObjectCollection();
        public virtual StockItemNominalCodes NominalCodes => ChildList(ref _nominals, "ItemID");
        public virtual StockItemNominalCodes StockItemNominalCodes => NominalCodes;
        public virtual StockItemSearchCatVals SearchCategories => ChildList(ref _categories, "ItemID");
        public virtual StockItemUnits Units => ChildList(ref _units, "ItemID");
        public virtual StockItemUnitUOMTypes UnitUoMTypes => DefaultUnits(ChildList(ref _uoms, "ItemID"));
        public virtual StockItemPrices StockItemPrices => ChildList(ref _prices, "ItemID");

        public virtual StockItemUnitUOMType BaseUnitOfMeasure => UnitUoMTypes.FirstOrDefault(u => u.UnitOfMeasureType == UnitTypeEnum.Base);
        public virtual StockItemUnitUOMType StockUnitOfMeasure => UnitUoMTypes.FirstOrDefault(u => u.UnitOfMeasureType == UnitTypeEnum.Stock);

        public virtual AnalysisCodeMappingCollection AnalysisCodeMappings =>
            AnalysisCodeMappingCollectionFactory.Factory.FetchForEntityInput(GetType().FullName);

        /// <summary>The quantities held in all the item's bins.</summary>
        public virtual StockHolding Holding => new StockHolding(Locations.Cast<BinItem>());

        /// <summary>Adds the item to a warehouse (once) and returns its warehouse item.</summary>
        public virtual WarehouseItem AddWarehouse(Warehouse warehouse)
        {
            var existing = Warehouses.FirstOrDefault(w => w.WarehouseDbKey == Key(warehouse));
            if (existing != null) return existing;
            var wi = new WarehouseItem { WarehouseDbKey = Key(warehouse) };
            Warehouses.Add(wi);
            return wi;
        }

        /// <summary>Adds a bin of a warehouse to the item.</summary>
        public virtual BinItem AddLocation(string binName, Warehouse warehouse, int allocationPriority)
        {
            var wi = AddWarehouse(warehouse);
            var bin = new BinItem { BinName = binName, AllocationPriority = allocationPriority, WarehouseItemObject = wi };
            Locations.Add(bin);
            return bin;
        }

        /// <summary>Saves the item, then its warehouses and bins (bins need their warehouse's key).</summary>
        public override void Update()
        {
            if (string.IsNullOrWhiteSpace(Code)) throw new SageAccountingException("A stock code is required.");
            base.Update();
        }

        protected internal override void OnDeleting()
        {
            if (Holding.QuantityInStock != 0) throw new CannotRemoveItemWithNonZeroStockLevelException("The item " + Code + " holds stock and cannot be deleted.");
        }
    }

    public partial class StockItems : PersistentObjectCollection<StockItem>
    {
        /// <summary>The item with the code, or null.</summary>
        public virtual StockItem this[string code] => this.FirstOrDefault(i => string.Equals(i.Code, code, StringComparison.OrdinalIgnoreCase));
    }

    /// <summary>Quantities held in a set of bins.</summary>
    public partial class StockHolding
    {
        internal StockHolding(IEnumerable<BinItem> bins)
        {
            foreach (var b in bins)
            {
                QuantityInStock += b.QuantityInStock;
                QuantityAllocated += b.QuantityAllocated;
                QuantityOnPOPOrder += b.QuantityOnPOPOrder;
                QuantityReserved += b.QuantityReserved;
            }
        }

        public decimal QuantityInStock { get; }
        public decimal QuantityAllocated { get; }
        public decimal QuantityOnPOPOrder { get; }
        public decimal QuantityReserved { get; }
        public decimal FreeStockAvailable => QuantityInStock - QuantityAllocated;
    }

    public partial class WarehouseItemHolding : StockHolding
    {
        internal WarehouseItemHolding(IEnumerable<BinItem> bins) : base(bins) { }
        public double FreeStockAvailableLessReserved => (double)(FreeStockAvailable - QuantityReserved);
    }

    public partial class StockLedger
    {
        public StockSetting Setting => Settings.Single<StockSetting>();
    }

    public partial class StockSetting : PersistentStockSetting
    {
    }

    public partial class StockSettings : PersistentObjectCollection<StockSetting>
    {
    }

    public partial class Warehouse : PersistentWarehouse
    {
        public static string NameField => "Name";

        [Alias("WarehouseID")]
        public virtual DbKey WarehouseID => PrimaryKey.GetDbKey();
    }

    public partial class Warehouses : PersistentObjectCollection<Warehouse>
    {
    }

    [PersistentObject(TableName = "Warehouse")]
    public partial class PersistentWarehouse : PersistableBusinessObject
    {
        [Alias("WarehouseName")]
        public virtual string Name { get; set; }
        public virtual string Description { get; set; }
    }

    /// <summary>A stock item held in a warehouse.</summary>
    [PersistentObject(TableName = "WarehouseItem")]
    public partial class WarehouseItem : PersistableBusinessObject
    {
        private BinItems _bins;

        [Alias("WarehouseItemID")]
        public virtual DbKey WarehouseItemID => PrimaryKey.GetDbKey();
        public virtual DbKey ItemID { get; set; }
        [Alias("WarehouseID")]
        public virtual DbKey WarehouseDbKey { get; set; }
        public virtual decimal MinimumLevel { get; set; }
        public virtual decimal MaximumLevel { get; set; }
        public virtual decimal ReorderLevel { get; set; }

        public virtual Warehouse Warehouse
        {
            get => Link<Warehouse>(WarehouseDbKey);
            set => WarehouseDbKey = Key(value);
        }

        public virtual string WarehouseName => Warehouse?.Name;
        public virtual StockItem Item => Link<StockItem>(ItemID);
        public virtual StockItem StockItem => Item;
        public virtual BinItems Bins => ChildList(ref _bins, "WarehouseItemID");
        public virtual WarehouseItemHolding Holding => new WarehouseItemHolding(Bins.Cast<BinItem>());
    }

    public partial class WarehouseItems : PersistentObjectCollection<WarehouseItem>
    {
    }

    [PersistentObject(TableName = "BinItem")]
    public partial class PersistentBinItem : PersistableBusinessObject
    {
        public virtual BinItem BinItem => (BinItem)this;
    }

    /// <summary>A bin of a warehouse holding an item, with the quantities in it.</summary>
    public partial class BinItem : PersistentBinItem
    {
        public static string BinNameField => "BinName";

        [Alias("BinItemID")]
        public virtual DbKey BinItemID => PrimaryKey.GetDbKey();
        public virtual DbKey ItemID { get; set; }
        public virtual DbKey WarehouseItemID { get; set; }
        public virtual string BinName { get; set; }
        public virtual int AllocationPriority { get; set; }
        public virtual decimal QuantityInStock { get; set; }
        public virtual decimal QuantityAllocated { get; set; }
        public virtual decimal QuantityOnPOPOrder { get; set; }
        public virtual decimal QuantityReserved { get; set; }

        internal WarehouseItem WarehouseItemObject;

        public virtual WarehouseItem WarehouseItem => WarehouseItemObject ?? Link<WarehouseItem>(WarehouseItemID);
        public virtual Warehouse Warehouse => WarehouseItem?.Warehouse;
        public virtual BinItemHolding Holding => new BinItemHolding(this);

        protected internal override void OnSaving()
        {
            if (WarehouseItemObject != null)
            {
                if (WarehouseItemObject.IsNew) WarehouseItemObject.Update();
                WarehouseItemID = Key(WarehouseItemObject);
                if (WarehouseItemObject.ItemID == null || WarehouseItemObject.ItemID.IsNull) { WarehouseItemObject.ItemID = ItemID; WarehouseItemObject.Update(); }
            }
        }
    }

    public partial class BinItems : PersistentObjectCollection<BinItem>
    {
    }

    public partial class BinItemHolding
    {
        private readonly BinItem _bin;
        internal BinItemHolding(BinItem bin) { _bin = bin; }
        public decimal QuantityInStock => _bin.QuantityInStock;
        public decimal QuantityAllocated => _bin.QuantityAllocated;
        public decimal FreeStockAvailable => _bin.QuantityInStock - _bin.QuantityAllocated;
        public decimal FreeStockAvailableLessReserved => _bin.QuantityInStock - _bin.QuantityAllocated - _bin.QuantityReserved;
        public decimal QuantityAllocatedSOP => _bin.QuantityAllocated;
        public decimal QuantityReserved => _bin.QuantityReserved;
    }

    [PersistentObject(TableName = "ProductGroup")]
    public partial class ProductGroup : PersistableBusinessObject
    {
        private ProdGroupSearchCats _categories;

        [Alias("ProductGroupID")]
        public virtual DbKey ProductGroupID => PrimaryKey.GetDbKey();
        [Alias("ProductGroupCode")]
        public virtual string Code { get; set; }
        public virtual string Description { get; set; }
        public virtual CostingMethodTypeEnum CostingMethod { get; set; }
        public virtual bool DoItemsUseUnits { get; set; }
        public virtual bool UseLandedCosts { get; set; }
        public virtual TraceableTypeEnum TraceableType { get; set; }
        public virtual bool ThisIsTheSOPProductGroup { get; set; }
        public virtual bool BuyPricesUseMultUnits { get; set; }
        public virtual bool BuyQuantsUseMultUnits { get; set; }
        public virtual bool SellPricesUseMultUnits { get; set; }
        public virtual bool DoItemsUseMarkup { get; set; }
        public virtual DbKey CostHeadingDbKey { get; set; }

        public virtual bool ItemsAreTraceable => TraceableType != TraceableTypeEnum.None;
        public virtual ProdGroupSearchCats SearchCategories => ChildList(ref _categories, "ProductGroupID");
        public virtual CostHeading CostHeading => Link<CostHeading>(CostHeadingDbKey);

        /// <summary>The product group with the key, or null.</summary>
        public static ProductGroup Fetch(DbKey key) => ObjectStoreEngine.Get<ProductGroup>(key);
    }

    public partial class ProductGroups : PersistentObjectCollection<ProductGroup>
    {
    }

    /// <summary>A search category and the values it allows.</summary>
    [PersistentObject(TableName = "SearchCategory")]
    public partial class SearchCategory : PersistableBusinessObject
    {
        private SearchValues _values;
        public virtual string Name { get; set; }
        public virtual SearchValues SearchValues => ChildList(ref _values, "SearchCategoryID");
    }

    [PersistentObject(TableName = "SearchValue")]
    public partial class SearchValue : PersistableBusinessObject
    {
        public virtual DbKey SearchCategoryID { get; set; }
        public virtual string Name { get; set; }
    }

    public partial class SearchValues : PersistentObjectCollection<SearchValue>
    {
    }

    [PersistentObject(TableName = "ProdGroupSearchCat")]
    public partial class ProdGroupSearchCat : PersistableBusinessObject
    {
        public virtual DbKey ProductGroupID { get; set; }
        public virtual DbKey SearchCategoryID { get; set; }
        public virtual SearchCategory SearchCategory => Link<SearchCategory>(SearchCategoryID);
    }

    public partial class ProdGroupSearchCats : PersistentObjectCollection<ProdGroupSearchCat>
    {
    }

    [PersistentObject(TableName = "StockItemSearchCatVal")]
    public partial class StockItemSearchCatVal : PersistableBusinessObject
    {
        public virtual DbKey ItemID { get; set; }
        public virtual DbKey SearchCategoryID { get; set; }
        public virtual DbKey SearchValueID { get; set; }

        public virtual SearchCategory SearchCategory
        {
            get => Link<SearchCategory>(SearchCategoryID);
            set => SearchCategoryID = Key(value);
        }

        public virtual SearchValue SearchValue
        {
            get => Link<SearchValue>(SearchValueID);
            set => SearchValueID = Key(value);
        }
    }

    public partial class StockItemSearchCatVals : PersistentObjectCollection<StockItemSearchCatVal>
    {
    }

    [PersistentObject(TableName = "StockUnitName")]
    public partial class Unit : PersistableBusinessObject
    {
        [Alias("UnitName")]
        public virtual string Name { get; set; }
        public virtual decimal MultipleOfBaseUnit { get; set; } = 1m;
    }

    public partial class Units : PersistentObjectCollection<Unit>
    {
    }

    [PersistentObject(TableName = "StockItemUnit")]
    public partial class StockItemUnit : PersistableBusinessObject
    {
        public virtual DbKey ItemID { get; set; }
        public virtual DbKey UnitDbKey { get; set; }
        public virtual decimal MultipleOfBaseUnit { get; set; } = 1m;
        public virtual decimal UnitPrecision { get; set; }
        public virtual bool UseOwnPrice { get; set; }
        public event EventHandler<ValidatedEventArgs> Validated;

        protected internal override void OnSaving() => Validated?.Invoke(this, new ValidatedEventArgs());

        public virtual Unit Unit
        {
            get => Link<Unit>(UnitDbKey);
            set => UnitDbKey = Key(value);
        }
    }

    public partial class StockItemUnits : PersistentObjectCollection<StockItemUnit>
    {
    }

    [PersistentObject(TableName = "StockItemUnitUOMType")]
    public partial class StockItemUnitUOMType : PersistableBusinessObject
    {
        public virtual DbKey ItemID { get; set; }
        public virtual DbKey StockItemUnitDbKey { get; set; }
        public virtual UnitTypeEnum UnitOfMeasureType { get; set; }
        public virtual decimal MultipleOfBaseUnit { get; set; } = 1m;
        public virtual bool LinkedToOrders => false;

        public virtual StockItemUnit StockItemUnit
        {
            get => PendingUnit ?? Link<StockItemUnit>(StockItemUnitDbKey);
            set => StockItemUnitDbKey = Key(value);
        }

        /// <summary>The unit; setting it on a type without an item unit adds one to the item.</summary>
        public virtual Unit Unit
        {
            get => StockItemUnit?.Unit;
            set
            {
                var unit = StockItemUnit;
                if (unit != null)
                {
                    unit.Unit = value;
                    return;
                }
                unit = new StockItemUnit { ItemID = ItemID, Unit = value, MultipleOfBaseUnit = MultipleOfBaseUnit };
                unit.Update();
                StockItemUnit = unit;
            }
        }
    }

    public partial class StockItemUnitUOMTypes : PersistentObjectCollection<StockItemUnitUOMType>
    {
    }

    [PersistentObject(TableName = "StockItemSupplier")]
    public partial class StockItemSupplier : PersistableBusinessObject
    {
        public virtual DbKey ItemID { get; set; }
        [Alias("PLSupplierAccountID")]
        public virtual DbKey SupplierDbKey { get; set; }
        public virtual DbKey CountryOfOriginDbKey { get; set; }
        public virtual string SupplierStockCode { get; set; } = string.Empty;
        public virtual bool Preferred { get; set; }
        public virtual decimal ListPrice { get; set; }
        public virtual DateTime ListPriceExpiryDate { get; set; }
        public virtual decimal LastBuyingPrice { get; set; }
        public virtual decimal LastOrderQuantity { get; set; }
        public virtual DateTime DateLastOrder { get; set; }
        public virtual short LeadTime { get; set; }
        public virtual TimeUnitEnum LeadTimeUnit { get; set; }
        public virtual decimal MinimumOrderQuantity { get; set; }
        public virtual decimal UsualOrderQuantity { get; set; }
        public virtual decimal OrderQuantityYTD { get; set; }
        public virtual decimal OrderValueYTD { get; set; }
        public virtual decimal QuantityOnOrder { get; set; }
        public virtual PricingSourceEnum PricingSource { get; set; }
        public virtual LandedCostsTypeEnum LandedCostsType { get; set; }
        public virtual decimal LandedCostsValue { get; set; }
        public virtual decimal LandedCostsPercentage { get; set; }

        public virtual StockItem Item
        {
            get => Link<StockItem>(ItemID);
            set { ItemID = Key(value); if (value != null && !value.Suppliers.Contains(this)) value.Suppliers.Add(this); }
        }

        public virtual PurchaseLedger.Supplier Supplier
        {
            get => Link<PurchaseLedger.Supplier>(SupplierDbKey);
            set => SupplierDbKey = Key(value);
        }

        public virtual CountryCode CountryOfOrigin
        {
            get => Link<CountryCode>(CountryOfOriginDbKey);
            set => CountryOfOriginDbKey = Key(value);
        }
    }

    public partial class StockItemSuppliers : PersistentObjectCollection<StockItemSupplier>
    {
    }

    [PersistentObject(TableName = "StockItemNominalCode")]
    public partial class StockItemNominalCode : PersistableBusinessObject
    {
        public virtual DbKey ItemID { get; set; }
        public virtual DbKey NLNominalAccountID { get; set; }
        public virtual NominalUsageTypeEnum NominalUsageType { get; set; }

        public virtual StockItem Item
        {
            get => Link<StockItem>(ItemID);
            set => ItemID = Key(value);
        }

        public virtual NominalCode NominalCode
        {
            get => Link<NominalCode>(NLNominalAccountID);
            set => NLNominalAccountID = Key(value);
        }
    }

    public partial class StockItemNominalCodes : PersistentObjectCollection<StockItemNominalCode>
    {
        public virtual StockItemNominalCode this[NominalUsageTypeEnum usage] => this.FirstOrDefault(n => n.NominalUsageType == usage);
    }

    [PersistentObject(TableName = "StockItemMemoNote")]
    public partial class StockItemMemoNote : SYSMemoNote
    {
        public virtual DbKey ItemID { get; set; }
    }

    public partial class StockItemMemoNotes : PersistentObjectCollection<StockItemMemoNote>
    {
        public virtual MemoNoteFactory MemoNoteFactory => new MemoNoteFactory(this);
    }

    [PersistentObject(TableName = "StockItemAlternative")]
    public partial class AlternativeItem : PersistableBusinessObject
    {
        public virtual DbKey ItemID { get; set; }
        public virtual DbKey AlternativeItemID { get; set; }
        public virtual bool Preferred { get; set; }

        public virtual StockItem Item
        {
            get => Link<StockItem>(ItemID);
            set => ItemID = Key(value);
        }

        public virtual StockItem StockItemAlternative
        {
            get => Link<StockItem>(AlternativeItemID);
            set => AlternativeItemID = Key(value);
        }
    }

    public partial class AlternativeItems : PersistentObjectCollection<AlternativeItem>
    {
    }

    [PersistentObject(TableName = "STKAutoGenerateSeparator")]
    public partial class STKAutoGenerateSeparator : PersistableBusinessObject
    {
        public virtual string Name { get; set; }
        public virtual string Character { get; set; }
        public virtual string NameAndCharacter => Name + " (" + Character + ")";
    }

    public partial class STKAutoGenerateSeparators : PersistentObjectCollection<STKAutoGenerateSeparator>
    {
    }

    [PersistentObject(TableName = "CostHeading")]
    public partial class CostHeading : PersistableBusinessObject
    {
        public virtual string Name { get; set; }
        public virtual CostHeadingType CostHeadingType { get; set; }
    }

    public partial class CostHeadings : PersistentObjectCollection<CostHeading>
    {
    }

    /// <summary>A movement of stock recorded in the stock transaction history.</summary>
    [PersistentObject(TableName = "StockTransaction")]
    public partial class StockTransaction : PersistableBusinessObject
    {
        public virtual long TransactionNo { get; set; }
        public virtual string TransactionType { get; set; }
        public virtual DbKey ItemID { get; set; }
        public virtual DbKey FromBinItemID { get; set; }
        public virtual DbKey ToBinItemID { get; set; }
        public virtual decimal Quantity { get; set; }
        public virtual string Reference { get; set; }
        public virtual string SecondReference { get; set; }
        public virtual DateTime TransactionDate { get; set; }
        public virtual string UserName { get; set; }
    }

    /// <summary>Moves a quantity of an item from one bin to another.</summary>
    public partial class LocationMovementTransfer : PersistableBusinessObject
    {
        public virtual StockItem StockItem { get; set; }
        public virtual BinItem LocationFrom { get; set; }
        public virtual BinItem LocationTo { get; set; }
        private decimal _transferQuantity;
        /// <summary>Set once the source bin is chosen, the quantity is checked against the bin's stock.</summary>
        public virtual decimal TransferQuantity { get => _transferQuantity; set { _transferQuantity = value; if (LocationFrom != null) CheckStockLevel(); } }
        public virtual DateTime TransferDate { get; set; } = DateTime.Today;
        public virtual string Reference { get; set; }
        public virtual string SecondReference { get; set; }
        public virtual TraceableGoodsOutAdjustment TraceableAdjustment { get; } = new TraceableGoodsOutAdjustment();

        /// <summary>Checks the transfer.</summary>
        public virtual void Validate()
        {
            if (StockItem == null) throw new SageAccountingException("A stock item must be given.");
            if (LocationFrom == null || LocationTo == null) throw new SageAccountingException("Both locations must be given.");
            if (Key(LocationFrom) == Key(LocationTo)) throw new SageAccountingException("The locations must differ.");
            if (TransferQuantity <= 0) throw new SageAccountingException("The quantity must be more than zero.");
        }

        /// <summary>A short bin raises a warning unless it is allowed.</summary>
        private void CheckStockLevel()
        {
            var from = ObjectStoreEngine.Get<BinItem>(Key(LocationFrom)) ?? LocationFrom;
            if (TransferQuantity > from.QuantityInStock)
                Application.AllowableWarnings.Raise(this, new StockLevelBelowZeroException("The transfer would take the stock level of " + StockItem?.Code + " in " + from.BinName + " below zero."));
            if (TransferQuantity > from.QuantityInStock - from.QuantityAllocated)
                Application.AllowableWarnings.Raise(this, new InsufficientFreeStockException("There is not enough free stock of " + StockItem?.Code + " in " + from.BinName + "."));
        }

        /// <summary>Moves the stock and records the transfer with the next transaction number.</summary>
        public virtual void Post()
        {
            Validate();
            var from = ObjectStoreEngine.Get<BinItem>(Key(LocationFrom));
            var to = ObjectStoreEngine.Get<BinItem>(Key(LocationTo));
            from.QuantityInStock -= TransferQuantity;
            to.QuantityInStock += TransferQuantity;
            from.Update();
            to.Update();
            new StockTransaction
            {
                TransactionNo = DataStore.Next("StockTransactionNo"), TransactionType = "Transfer", ItemID = Key(StockItem),
                FromBinItemID = Key(from), ToBinItemID = Key(to), Quantity = TransferQuantity, Reference = Reference,
                SecondReference = SecondReference, TransactionDate = TransferDate, UserName = Application.ActiveUserName,
            }.Update();
        }

        public override void Update() => Post();
    }

    /// <summary>The batch or serial numbers a goods-out movement takes (none in the demo company).</summary>
    public partial class TraceableGoodsOutAdjustment
    {
        public List<TraceableAdjustmentItem> AdjustmentItems { get; } = new List<TraceableAdjustmentItem>();
        public decimal ActivityQuantity { get; set; }
        /// <summary>
        /// Populate has an empty body here, so AdjustmentItems stays empty unless the caller fills
        /// it, while in Sage 200 Populate loads the batch or serial numbers the movement can take.
        /// Confirm has an empty body too.
        /// </summary>
        public void Populate() { }
        public void Confirm() { }
    }

    public partial class TraceableAdjustmentItem
    {
        public string IdentificationNo { get; set; }
        public string SupplierRef { get; set; }
        public decimal AvailableQuantity { get; set; }
        public decimal Quantity { get; set; }
        public bool IsSelected { get; set; }
        public bool IsAllocated { get; set; }
        public DateTime ReceiptDate { get; set; }
        public DateTime SellByDate { get; set; }
        public DateTime UseByDate { get; set; }
    }

    /// <summary>Changes the stock allocated to a customer's order lines for an item.</summary>
    public partial class StockAllocationAdjustment : IDisposable
    {
        public StockItem StockItem { get; set; }
        public SalesLedger.Customer Customer { get; set; }
        public DateTime AdjustmentDate { get; set; } = DateTime.Today;
        public string AdjustmentDescription { get; set; }
        public List<StockAllocationAdjustmentItem> Allocations { get; } = new List<StockAllocationAdjustmentItem>();

        /// <summary>Lists the order lines of the item (and customer) that hold an allocation.</summary>
        public void PopulateAllocations()
        {
            Allocations.Clear();
            foreach (SOP.SOPStandardItemLine line in new SOP.SOPOrderReturnLines())
            {
                if (line.ItemID != Key(StockItem) || line.AllocatedQuantity == 0) continue;
                if (Customer != null && line.SOPOrderReturn?.CustomerDbKey != Key(Customer)) continue;
                Allocations.Add(new StockAllocationAdjustmentItem { Line = line, AdjustmentDescription = line.SOPOrderReturn?.DocumentNo, NewQuantity = line.AllocatedQuantity });
            }
        }

        /// <summary>Applies the new quantities to the lines and the item's bins.</summary>
        public void Post()
        {
            foreach (var a in Allocations.Where(x => x.NewQuantity != x.Line.AllocatedQuantity))
            {
                var change = a.NewQuantity - a.Line.AllocatedQuantity;
                a.Line.AllocatedQuantity = a.NewQuantity;
                a.Line.Update();
                var bin = a.Line.WarehouseItem?.Bins.FirstOrDefault();
                if (bin != null) { bin.QuantityAllocated += change; bin.Update(); }
            }
        }

        private static DbKey Key(PersistentObject o) => o?.PrimaryKey.GetDbKey() ?? DbKey.Null;
        public void Dispose() { }
    }

    public partial class StockAllocationAdjustmentItem
    {
        internal SOP.SOPStandardItemLine Line;
        public string AdjustmentDescription { get; set; }
        public decimal NewQuantity { get; set; }
    }
}

namespace Sage.Accounting.Stock.Views
{
    /// <summary>A bin of an item with its warehouse.</summary>
    [PersistentObject(TableName = "BinItem")]
    public partial class BinItemWarehouseView : View
    {
        public static string BinNameField => "BinName";
        public static string ItemDbKeyField => "ItemID";

        public virtual DbKey ItemID { get; set; }
        public virtual DbKey WarehouseItemID { get; set; }
        public virtual string BinName { get; set; }

        public virtual BinItem BinItem => ObjectStoreEngine.Get<BinItem>(PrimaryKey.GetDbKey());
        [Alias("WarehouseName")]
        public virtual string Name => ObjectStoreEngine.Get<WarehouseItem>(WarehouseItemID)?.WarehouseName;
    }

    public partial class BinItemWarehouseViews : PersistentObjectCollection<BinItemWarehouseView>
    {
    }

    [PersistentObject(TableName = "SearchValue")]
    public partial class ProdGroupSearchValueView : View
    {
        public virtual string Name { get; set; }
        public virtual DbKey SearchCategoryID { get; set; }
    }

    public partial class ProdGroupSearchValueViews : PersistentObjectCollection<ProdGroupSearchValueView>
    {
    }

    /// <summary>A stock item as the price lists show it.</summary>
    [PersistentObject(TableName = "StockItem")]
    public partial class StockItemTypeView : View
    {
        [MetaDataField(IsPrimaryKey = true, ColumnName = "ItemID")]
        public virtual DbKey Item => PrimaryKey.GetDbKey();
        public virtual string Code { get; set; }
        public virtual string Name { get; set; }
        public virtual string Description { get; set; }
        public virtual decimal FreeStockQuantity => ObjectStoreEngine.Get<StockItem>(Item)?.FreeStockQuantity ?? 0;
    }

    public partial class StockItemTypeViews : PersistentObjectCollection<StockItemTypeView>
    {
    }

    [PersistentObject(TableName = "StockItemUnit")]
    public partial class StockItemUnitView : View
    {
        public virtual DbKey ItemID { get; set; }
        public virtual DbKey UnitDbKey { get; set; }
        public virtual string Name => ObjectStoreEngine.Get<Unit>(UnitDbKey)?.Name;
        public virtual StockItemUnit StockItemUnit => ObjectStoreEngine.Get<StockItemUnit>(PrimaryKey.GetDbKey());
    }

    public partial class StockItemUnitViews : PersistentObjectCollection<StockItemUnitView>
    {
    }

    [PersistentObject(TableName = "WarehouseItem")]
    public partial class WarehouseStockItemView : View
    {
        [Alias("Item")]
        public virtual DbKey ItemID { get; set; }
        [Alias("WarehouseID")]
        public virtual DbKey WarehouseDbKey { get; set; }
        public virtual WarehouseItem WarehouseItem => ObjectStoreEngine.Get<WarehouseItem>(PrimaryKey.GetDbKey());
        public virtual StockItem StockItem => ObjectStoreEngine.Get<StockItem>(ItemID);
        [Alias("Name")]
        public virtual string WarehouseName => ObjectStoreEngine.Get<Warehouse>(WarehouseDbKey)?.Name;
    }

    public partial class WarehouseStockItemViews : PersistentObjectCollection<WarehouseStockItemView>
    {
    }
}
