/*
 * Carries one stock item's data between layers as a data contract: plain item fields, Y/N flag
 * strings, nullable numeric and boolean settings, and nested DTOs for nominal accounts, suppliers,
 * alternatives, locations, memos, units and manufacturing. Most nested references are created on
 * first read, so their getters return an empty object instead of null. The memo slots, search
 * categories and sales-and-purchase units are set only in the constructor. Only members marked
 * DataMember are part of the contract, so UOMSageObject, LocationsToDelete and the three tax
 * properties stay out of it. The Locations list is linked to this item as its parent when assigned
 * and is exposed again as the base class's Children, while Reference reads and writes Name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using Prilelia.Sage200.Server.Types;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// Serialised as a data contract, so a member is part of the serialised form only when it
    /// carries DataMember; the DTOField attributes attach a caption and, for some fields, a length
    /// or special property to each member.
    /// </summary>
    [DataContract]
    public class StockDto : MasterDTO , ITaxCode
    {

        #region Constructor

        /// <summary>
        /// Fills the collections and memo slots that have no lazy getter, so a newly constructed
        /// item never exposes them as null. DataContractSerializer does not run constructors, so an
        /// item it deserialises has these set only when the payload carries them.
        /// </summary>
        public StockDto()
        {
            SearchCategories = new List<ItemSearchDTO>();

            // Starts at false instead of the nullable default of null, so a new item holds a
            // definite value here.
            IgnoreMissingLocations = false;
            // The ten memo slots are filled one by one because their getters, unlike the supplier
            // and location getters, do not create an instance on demand; assigning null later
            // leaves a slot null.
            Memo1 = new MemoDTO();
            Memo2 = new MemoDTO();
            Memo3 = new MemoDTO();
            Memo4 = new MemoDTO();
            Memo5 = new MemoDTO();
            Memo6 = new MemoDTO();
            Memo7 = new MemoDTO();
            Memo8 = new MemoDTO();
            Memo9 = new MemoDTO();
            Memo10 = new MemoDTO();
            // Like SearchCategories, this list has a plain getter, so this line is its only
            // default.
            SalesAndPurchaseUnits = new List<StockUnitUOM>();
        }
        #endregion

        #region Property height

        /// <summary>
        /// Backing field for the overridden base-class Code, the only property in this class
        /// flagged as the key.
        /// </summary>
        private string _Code;
        [DataMember]
        [DTOField("Code", SpecialProperties = SpecialProperties.Key, Length = 30)]
        public override string Code
        {
            get { return _Code; }
            set { _Code = value; }
        }
        /// <summary>
        /// Name also backs Reference at the end of the class, so writing either one changes the
        /// other.
        /// </summary>
        private string _Name;
        [DataMember]
        [DTOField("Name(Required when creating new stock item)", Length = 60)]
        public string Name
        {
            get { return _Name; }
            set { _Name = value; }
        }
        private string _Description;
        [DataMember]
        [DTOField("Item Description")]
        public string Description
        {
            get { return _Description; }
            set { _Description = value; }
        }
        private string _ProductGroupCode;
        [DataMember]
        [DTOField("Product Group Code", Length = 20)]
        public string ProductGroupCode
        {
            get { return _ProductGroupCode; }
            set { _ProductGroupCode = value; }
        }
        /// <summary>
        /// Y/N flags in this class are single-character strings rather than booleans, and the
        /// setters store any value as given; the traceability flags further down use bool? instead.
        /// </summary>
        private string _Status;
        [DataMember]
        [DTOField("Active(Y/N)?", Length = 1)]
        public string Status
        {
            get { return _Status; }
            set { _Status = value; }
        }
        private DateTime? _InactivationDate;
        [DataMember]
        [DTOField("Inactivation Date")]
        public DateTime? InactivationDate
        {
            get { return _InactivationDate; }
            set { _InactivationDate = value; }
        }
        private string _StockUnit;
        [DataMember]
        [DTOField("Stock Unit", Length = 20)]
        public string StockUnit
        {
            get { return _StockUnit; }
            set { _StockUnit = value; }
        }
        private string _Manufacturer;
        [DataMember]
        [DTOField("Manufacturer", Length = 40)]
        public string Manufacturer
        {
            get { return _Manufacturer; }
            set { _Manufacturer = value; }
        }
        private string _PartNumber;
        [DataMember]
        [DTOField("Part Number", Length = 40)]
        public string PartNumber
        {
            get { return _PartNumber; }
            set { _PartNumber = value; }
        }
        private string _LabelPrintingOptions;
        [DataMember]
        [DTOField("Label Printing Options", Length = 30)]
        public string LabelPrintingOptions
        {
            get { return _LabelPrintingOptions; }
            set { _LabelPrintingOptions = value; }
        }
        private string _AllowSalesOrders;
        [DataMember]
        [DTOField("Allow Sales Orders(Y/N)", 1)]
        public string AllowSalesOrders
        {
            get { return _AllowSalesOrders; }
            set { _AllowSalesOrders = value; }
        }
        private double? _AverageBuyingPrice;
        [DataMember]
        [DTOField("Average Buying Price/Standard Cost Price(Costing method)")]
        public double? AverageBuyingPrice
        {
            get { return _AverageBuyingPrice; }
            set { _AverageBuyingPrice = value; }
        }
        private string _UseItemDescriptiononOrdersandInvoices;
        [DataMember]
        [DTOField("Use Item Description on Orders and Invoices(Y/N)", Length = 1)]
        public string UseItemDescriptiononOrdersandInvoices
        {
            get { return _UseItemDescriptiononOrdersandInvoices; }
            set { _UseItemDescriptiononOrdersandInvoices = value; }
        }
        /// <summary>
        /// Created empty on first read, so callers can add prices without a null check; setting
        /// null only clears it until the next read creates a new empty list.
        /// </summary>
        private List<SellingPriceDTO> _sellingPrice;
        [DataMember]
        [DTOFieldArray("SellingPrice List", 5, SpecialProperties = SpecialProperties.NoCreate)]
        public List<SellingPriceDTO> SellingPrice
        {
            get {
                if (_sellingPrice == null)
                    _sellingPrice = new List<SellingPriceDTO>();
                    return _sellingPrice; }
            set { _sellingPrice = value; }
        }
        private string _Barcode;
        [DataMember]
        [DTOField("Bar code", Length = 60)]
        public string Barcode
        {
            get { return _Barcode; }
            set { _Barcode = value; }
        }
        /// <summary>
        /// Each of the four nominal-account references is created lazily in the same way, so
        /// reading one that was never set yields a blank account object rather than null. Because
        /// serialising reads the getter, a blank object is also what gets written out.
        /// </summary>
        private FinancialNominalAccountDTO _stockNominalAccountDto;
        [DataMember]
        [DTOField("Stock Default Nominal Code", SpecialProperties.NoCreate)]
        public FinancialNominalAccountDTO StockDefaultNominalCode
        {
            get {
                if (_stockNominalAccountDto == null)
                    _stockNominalAccountDto = new FinancialNominalAccountDTO();
                    return _stockNominalAccountDto; }
            set { _stockNominalAccountDto = value; }
        }
        private FinancialNominalAccountDTO _revenueNominalAccountDto;
        [DataMember]
        [DTOField("Revenue Default Nominal Code", SpecialProperties.NoCreate)]
        public FinancialNominalAccountDTO RevenueDefaultNominalCode
        {
            get {
                if (_revenueNominalAccountDto == null)
                    _revenueNominalAccountDto = new FinancialNominalAccountDTO();
                return _revenueNominalAccountDto; }
            set { _revenueNominalAccountDto = value; }
        }
        private FinancialNominalAccountDTO _accruedReceiptsNominalAccountDto;
        [DataMember]
        [DTOField("Default Nominal Code", SpecialProperties.NoCreate)]
        public FinancialNominalAccountDTO AccruedReceiptsDefaultNominalCode
        {
            get {
                if (_accruedReceiptsNominalAccountDto == null)
                    _accruedReceiptsNominalAccountDto = new FinancialNominalAccountDTO();
                return _accruedReceiptsNominalAccountDto; }
            set { _accruedReceiptsNominalAccountDto = value; }
        }
        private FinancialNominalAccountDTO _issuesNominalAccountDto;
        [DataMember]
        [DTOField("Issues Receips Default Nominal Code", SpecialProperties.NoCreate)]
        public FinancialNominalAccountDTO IssuesDefaultNominalCode
        {
            get {
                if (_issuesNominalAccountDto == null)
                    _issuesNominalAccountDto = new FinancialNominalAccountDTO();
                return _issuesNominalAccountDto; }
            set { _issuesNominalAccountDto = value; }
        }
        private string _CommodityCode;
        [DataMember]
        [DTOField("Commodity Code", Length = 10)]
        public string CommodityCode
        {
            get { return _CommodityCode; }
            set { _CommodityCode = value; }
        }
        /// <summary>
        /// Weight, like the other numeric settings, is nullable, so an absent value stays distinct
        /// from zero.
        /// </summary>
        private double? _Weight;
        [DataMember]
        [DTOField("Weight")]
        public double? Weight
        {
            get { return _Weight; }
            set { _Weight = value; }
        }
        private int? _StockTakeCyclePeriod;
        [DataMember]
        [DTOField("Stock take days")]
        public int? StockTakeCyclePeriod
        {
            get { return _StockTakeCyclePeriod; }
            set { _StockTakeCyclePeriod = value; }
        }
        /// <summary>
        /// The supplementary-unit flag is a string, while SupplementaryUnitRatio is a double?;
        /// neither setter checks the other value.
        /// </summary>
        private string _UseSupplimentaryUnits;
        [DataMember]
        [DTOField("Use Supplimentary Units(Y/N)?", Length = 1)]
        public string UseSupplimentaryUnits
        {
            get { return _UseSupplimentaryUnits; }
            set { _UseSupplimentaryUnits = value; }
        }
        private string _SuppressMassOnDeclaration;
        [DataMember]
        [DTOField("Suppress mass on decleartion(Y/N)?", Length = 1)]
        public string SuppressMassOnDeclaration
        {
            get { return _SuppressMassOnDeclaration; }
            set { _SuppressMassOnDeclaration = value; }
        }
        private double? _SupplementaryUnitRatio;
        [DataMember]
        [DTOField("Supplementary Unit Ratio")]
        public double? SupplementaryUnitRatio
        {
            get { return _SupplementaryUnitRatio; }
            set { _SupplementaryUnitRatio = value; }
        }
        private string _UseReverseChargeVATRules;
        [DataMember]
        [DTOField("Use Reverse charge VAT rules(Y/N)?", Length = 1)]
        public string UseReverseChargeVATRules
        {
            get { return _UseReverseChargeVATRules; }
            set { _UseReverseChargeVATRules = value; }
        }
        private string _WEEEItem;
        [DataMember]
        [DTOField("WEEE Item(Y/N)?", Length = 1)]
        public string WEEEItem
        {
            get { return _WEEEItem; }
            set { _WEEEItem = value; }
        }
        private string _LandedCost;
        [DataMember]
        [DTOField("Landed Cost(NA/P/V)?", Length = 15)]
        public string LandedCost
        {
            get { return _LandedCost; }
            set { _LandedCost = value; }
        }
        private string _CountryOfOrigin;
        [DataMember]
        [DTOField("Country of Origin", Length = 2)]
        public string CountryOfOrigin
        {
            get { return _CountryOfOrigin; }
            set { _CountryOfOrigin = value; }
        }
        /// <summary>
        /// Created lazily, like the supplier, alternative, location, stock balance, unit and
        /// manufacturing references below.
        /// </summary>
        private AnalysisCodesDTO _analysisCodes;
        [DataMember]
        [DTOField("SellingPrice List", SpecialProperties = SpecialProperties.NoCreate)]
        public AnalysisCodesDTO AnalysisCodes
        {
            get {
                if (_analysisCodes == null)
                    _analysisCodes = new AnalysisCodesDTO();
                return _analysisCodes; }
            set { _analysisCodes = value; }
        }
        /// <summary>
        /// Unlike SellingPrice, this list has no lazy getter and depends on the constructor for its
        /// empty default. It is null after an explicit null assignment or after deserialisation
        /// that omits it.
        /// </summary>
        private List<ItemSearchDTO> _SearchCategories;
        [DataMember]
        [DTOFieldArray("Search Categories", 5, SpecialProperties = SpecialProperties.NoCreate)]
        public List<ItemSearchDTO> SearchCategories
        {
            get { return _SearchCategories; }
            set { _SearchCategories = value; }
        }
        /// <summary>
        /// Five fixed supplier slots instead of a list; each getter creates an empty supplier on
        /// first read, so none of the five is ever null to a reader.
        /// </summary>
        private SuppliersDTO _supplierDto1;
        [DataMember]
        [DTOField("Supplier 1", SpecialProperties.NoCreate)]
        public SuppliersDTO Supplier1
        {
            get {
                if (_supplierDto1 == null)
                    _supplierDto1 = new SuppliersDTO();
                return _supplierDto1; }
            set { _supplierDto1 = value; }
        }
        private SuppliersDTO _supplierDto2;
        [DataMember]
        [DTOField("Supplier 2", SpecialProperties.NoCreate)]
        public SuppliersDTO Supplier2
        {
            get {
                if (_supplierDto2 == null)
                    _supplierDto2 = new SuppliersDTO();
                return _supplierDto2; }
            set { _supplierDto2 = value; }
        }
        private SuppliersDTO _supplierDto3;
        [DataMember]
        [DTOField("Supplier 3", SpecialProperties.NoCreate)]
        public SuppliersDTO Supplier3
        {
            get {
                if (_supplierDto3 == null)
                    _supplierDto3 = new SuppliersDTO();
                return _supplierDto3; }
            set { _supplierDto3 = value; }
        }
        private SuppliersDTO _supplierDto4;
        [DataMember]
        [DTOField("Supplier 4", SpecialProperties.NoCreate)]
        public SuppliersDTO Supplier4
        {
            get {
                if (_supplierDto4 == null)
                    _supplierDto4 = new SuppliersDTO();
                return _supplierDto4; }
            set { _supplierDto4 = value; }
        }
        private SuppliersDTO _supplierDto5;
        [DataMember]
        [DTOField("Supplier 5", SpecialProperties.NoCreate)]
        public SuppliersDTO Supplier5
        {
            get {
                if (_supplierDto5 == null)
                    _supplierDto5 = new SuppliersDTO();
                return _supplierDto5; }
            set { _supplierDto5 = value; }
        }
        /// <summary>
        /// The alternative slots follow the same five-slot lazy pattern as the suppliers.
        /// </summary>
        private AlternativeDto _alternativeDto1;
        [DataMember]
        [DTOField("Alternative 1", SpecialProperties.NoCreate)]
        public AlternativeDto Alternative1
        {
            get {
                if (_alternativeDto1 == null)
                    _alternativeDto1 = new AlternativeDto();
                return _alternativeDto1; }
            set { _alternativeDto1 = value; }
        }
        private AlternativeDto _alternativeDto2;
        [DataMember]
        [DTOField("Alternative 2", SpecialProperties.NoCreate)]
        public AlternativeDto Alternative2
        {
            get {
                if (_alternativeDto2 == null)
                    _alternativeDto2 = new AlternativeDto();
                return _alternativeDto2; }
            set { _alternativeDto2 = value; }
        }
        private AlternativeDto _alternativeDto3;
        [DataMember]
        [DTOField("Alternative 3", SpecialProperties.NoCreate)]
        public AlternativeDto Alternative3
        {
            get {
                if (_alternativeDto3 == null)
                    _alternativeDto3 = new AlternativeDto();
                return _alternativeDto3; }
            set { _alternativeDto3 = value; }
        }
        private AlternativeDto _alternativeDto4;
        [DataMember]
        [DTOField("Alternative 4", SpecialProperties.NoCreate)]
        public AlternativeDto Alternative4
        {
            get {
                if (_alternativeDto4 == null)
                    _alternativeDto4 = new AlternativeDto();
                return _alternativeDto4; }
            set { _alternativeDto4 = value; }
        }
        private AlternativeDto _alternativeDto5;
        [DataMember]
        [DTOField("Alternative 5", SpecialProperties.NoCreate)]
        public AlternativeDto Alternative5
        {
            get {
                if (_alternativeDto5 == null)
                    _alternativeDto5 = new AlternativeDto();
                return _alternativeDto5; }
            set { _alternativeDto5 = value; }
        }
        /// <summary>
        /// Nullable and without a DTOField, unlike most item fields; the constructor sets it to
        /// false.
        /// </summary>
        private bool? _IgnoreMissingLocations;
        [DataMember]
        public bool? IgnoreMissingLocations
        {
            get { return _IgnoreMissingLocations; }
            set { _IgnoreMissingLocations = value; }
        }

        /// <summary>
        /// Unlike the five single-location slots below, this list is not created on demand and
        /// stays null until it is assigned.
        /// </summary>
        private LocationList _locationList;
        [DataMember]
        [DTOField("Locations", SpecialProperties.Child)]
        public LocationList Locations
        {
            get
            {
                return _locationList;
            }

            set
            {
                _locationList = value;
                // A parent is attached only for a non-null list; assigning null just clears the
                // field.
                if (value != null)
                    _locationList.SetParent(this);
            }
        }

        /// <summary>
        /// Exposes Locations through the base type's IChildrenList, so code working with the base
        /// class reaches the same list instance.
        /// </summary>
        public override global::Prilelia.DTO.Base.Core.IChildrenList Children
        {
            get
            {
                return Locations;
            }

            // Assignments through Children are discarded; the list has to be set through Locations
            // so that SetParent runs.
            set
            {
            }
        }
        /// <summary>
        /// Five single-location slots, carried as DataMember but without DTOField attributes. Each
        /// is created empty on first read, separately from the Locations list.
        /// </summary>
        private LocationDto _locationDto1;
        [DataMember]
        public LocationDto Location1
        {
            get {
                if (_locationDto1 == null)
                    _locationDto1 = new LocationDto();
                return _locationDto1; }
            set { _locationDto1 = value; }
        }
        private LocationDto _locationDto2;
        [DataMember]
        public LocationDto Location2
        {
            get {
                if (_locationDto2 == null)
                    _locationDto2 = new LocationDto();
                return _locationDto2; }
            set { _locationDto2 = value; }
        }
        private LocationDto _locationDto3;
        [DataMember]
        public LocationDto Location3
        {
            get {
                if (_locationDto3 == null)
                    _locationDto3 = new LocationDto();
                return _locationDto3; }
            set { _locationDto3 = value; }
        }
        private LocationDto _locationDto4;
        [DataMember]
        public LocationDto Location4
        {
            get {
                if (_locationDto4 == null)
                    _locationDto4 = new LocationDto();
                return _locationDto4;
            }
            set { _locationDto4 = value; }
        }
        private LocationDto _locationDto5;
        [DataMember]
        public LocationDto Location5
        {
            get {
                if (_locationDto5 == null)
                    _locationDto5 = new LocationDto();
                return _locationDto5; }
            set { _locationDto5 = value; }
        }
        private MemoDTO _Memo1;
        [DataMember]
        [DTOField("Memo 1", SpecialProperties = SpecialProperties.NoCreate)]
        public MemoDTO Memo1
        {
            get { return _Memo1; }
            set { _Memo1 = value; }
        }
        private MemoDTO _Memo2;
        [DataMember]
        [DTOField("Memo 2", SpecialProperties = SpecialProperties.NoCreate)]
        public MemoDTO Memo2
        {
            get { return _Memo2; }
            set { _Memo2 = value; }
        }
        private MemoDTO _Memo3;
        [DataMember]
        [DTOField("Memo 3", SpecialProperties = SpecialProperties.NoCreate)]
        public MemoDTO Memo3
        {
            get { return _Memo3; }
            set { _Memo3 = value; }
        }
        private MemoDTO _Memo4;
        [DataMember]
        [DTOField("Memo 4", SpecialProperties = SpecialProperties.NoCreate)]
        public MemoDTO Memo4
        {
            get { return _Memo4; }
            set { _Memo4 = value; }
        }
        private MemoDTO _Memo5;
        [DataMember]
        [DTOField("Memo 5", SpecialProperties = SpecialProperties.NoCreate)]
        public MemoDTO Memo5
        {
            get { return _Memo5; }
            set { _Memo5 = value; }
        }
        private MemoDTO _Memo6;
        [DataMember]
        [DTOField("Memo 6", SpecialProperties = SpecialProperties.NoCreate)]
        public MemoDTO Memo6
        {
            get { return _Memo6; }
            set { _Memo6 = value; }
        }
        private MemoDTO _Memo7;
        [DataMember]
        [DTOField("Memo 7", SpecialProperties = SpecialProperties.NoCreate)]
        public MemoDTO Memo7
        {
            get { return _Memo7; }
            set { _Memo7 = value; }
        }
        private MemoDTO _Memo8;
        [DataMember]
        [DTOField("Memo 8", SpecialProperties = SpecialProperties.NoCreate)]
        public MemoDTO Memo8
        {
            get { return _Memo8; }
            set { _Memo8 = value; }
        }
        private MemoDTO _Memo9;
        [DataMember]
        [DTOField("Memo 9", SpecialProperties = SpecialProperties.NoCreate)]
        public MemoDTO Memo9
        {
            get { return _Memo9; }
            set { _Memo9 = value; }
        }
        private MemoDTO _Memo10;
        [DataMember]
        [DTOField("Memo 10", SpecialProperties = SpecialProperties.NoCreate)]
        public MemoDTO Memo10
        {
            get { return _Memo10; }
            set { _Memo10 = value; }
        }
        private string _CommentPickingList;
        [DataMember]
        [DTOField("Default comment for Picking List", Length = 160)]
        public string CommentPickingList
        {
            get { return _CommentPickingList; }
            set { _CommentPickingList = value; }
        }
        private string _CommentDespatchNote;
        [DataMember]
        [DTOField("Default comment for Despatch Note", Length = 160)]
        public string CommentDespatchNote
        {
            get { return _CommentDespatchNote; }
            set { _CommentDespatchNote = value; }
        }
        /// <summary>
        /// A plain bool, so it defaults to false and always serialises a definite value, unlike the
        /// nullable flags around it.
        /// </summary>
        private bool _IgnoreInactiveProducts;
        [DataMember]
        public bool IgnoreInactiveProducts
        {
            get { return _IgnoreInactiveProducts; }
            set { _IgnoreInactiveProducts = value; }
        }
        /// <summary>
        /// Fully qualified type name; created lazily like the other nested references.
        /// </summary>
        private Prilelia.Sage200.Finance.Server.Types.StockBalanceDTO _stockBalanceDto;
        [DataMember]
        [DTOField("Available Stock Balance", SpecialProperties = SpecialProperties.NoCreate)]
        public Prilelia.Sage200.Finance.Server.Types.StockBalanceDTO StockBalanceDto
        {
            get {
                if (_stockBalanceDto == null)
                    _stockBalanceDto = new Prilelia.Sage200.Finance.Server.Types.StockBalanceDTO();
                return _stockBalanceDto; }
            set { _stockBalanceDto = value; }
        }
        /// <summary>
        /// Three unit references (base unit, product group base unit and product group stock unit)
        /// each default to an empty StockUnitUOM on first read. They are separate from the
        /// SalesAndPurchaseUnits list.
        /// </summary>
        private StockUnitUOM _baseUnit;
        [DataMember]
        [DTOField("Base Unit", SpecialProperties = SpecialProperties.NoCreate)]
        public StockUnitUOM BaseUnit
        {
            get {
                if (_baseUnit == null)
                    _baseUnit = new StockUnitUOM();
                return _baseUnit;
            }
            set { _baseUnit = value; }
        }
        private StockUnitUOM _productGroupBaseUnit;
        [DataMember]
        [DTOField("Product Group Base Unit", SpecialProperties = SpecialProperties.NoCreate)]
        public StockUnitUOM ProductGroupBaseUnit
        {
            get {
                if (_productGroupBaseUnit == null)
                    _productGroupBaseUnit = new StockUnitUOM();
                return _productGroupBaseUnit;
            }
            set { _productGroupBaseUnit = value; }
        }
        private StockUnitUOM _productGroupStockUnit;
        [DataMember]
        [DTOField("Product Group Stock Unit", SpecialProperties = SpecialProperties.NoCreate)]
        public StockUnitUOM ProductGroupStockUnit
        {
            get {
                if (_productGroupStockUnit == null)
                    _productGroupStockUnit = new StockUnitUOM();
                return _productGroupStockUnit;
            }
            set { _productGroupStockUnit = value; }
        }
        /// <summary>
        /// Initialised by the constructor and exposed through a plain getter, so it can be
        /// replaced, or set to null, as a whole.
        /// </summary>
        private List<StockUnitUOM> _SalesAndPurchaseUnits;
        [DataMember]
        [DTOFieldArray("Sales And Purchase Units", 5, SpecialProperties = SpecialProperties.NoCreate)]
        public List<StockUnitUOM> SalesAndPurchaseUnits
        {
            get { return _SalesAndPurchaseUnits; }
            set { _SalesAndPurchaseUnits = value; }
        }
        private string _TraceableType;
        [DataMember]
        [DTOField("Traceable Type")]
        public string TraceableType
        {
            get { return _TraceableType; }
            set { _TraceableType = value; }
        }
        /// <summary>
        /// From here on the traceability settings use bool?, so each one can stay unset (null)
        /// instead of being forced to false.
        /// </summary>
        private bool? _SingleBatch;
        [DataMember]
        [DTOField("Sale from single batch (Y/N)?")]
        public bool? SingleBatch
        {
            get { return _SingleBatch; }
            set { _SingleBatch = value; }
        }
        private bool? _AllowDuplicateNumbers;
        [DataMember]
        [DTOField("Allow duplicate numbers (Y/N)?")]
        public bool? AllowDuplicateNumbers
        {
            get { return _AllowDuplicateNumbers; }
            set { _AllowDuplicateNumbers = value; }
        }
        private bool? _UsesAlternativeRef;
        [DataMember]
        [DTOField("Use Alternative References (Y/N)?")]
        public bool? UsesAlternativeRef
        {
            get { return _UsesAlternativeRef; }
            set { _UsesAlternativeRef = value; }
        }

        private bool? _UsesSellByDates;
        [DataMember]
        [DTOField("Use Sell-By-Dates (Y/N)?")]
        public bool? UsesSellByDates
        {
            get { return _UsesSellByDates; }
            set { _UsesSellByDates = value; }
        }
        private bool? _UsesUseByDates;
        [DataMember]
        [DTOField("Use Use-By-Dates (Y/N)?")]
        public bool? UsesUseByDates
        {
            get { return _UsesUseByDates; }
            set { _UsesUseByDates = value; }
        }
        private int? _ShelfLife;
        [DataMember]
        [DTOField("Shelf Life")]
        public int? ShelfLife
        {
            get { return _ShelfLife; }
            set { _ShelfLife = value; }
        }
        private string _ShelfLifeType;
        [DataMember]
        [DTOField("Shelf Life Type")]
        public string ShelfLifeType
        {
            get { return _ShelfLifeType; }
            set { _ShelfLifeType = value; }
        }
        private bool? _BatchSerialRecorded;
        [DataMember]
        [DTOField("Force batch/serial numbers on receipt (Y/N)")]
        public bool? BatchSerialRecorded
        {
            get { return _BatchSerialRecorded; }
            set { _BatchSerialRecorded = value; }
        }
        private bool? _IncludeNosOnCountSheets;
        [DataMember]
        [DTOField("Include individual batch and serial numbers on count sheets (Y/N)")]
        public bool? IncludeNosOnCountSheets
        {
            get { return _IncludeNosOnCountSheets; }
            set { _IncludeNosOnCountSheets = value; }
        }
        private string _AutomaticNumberGeneration;
        [DataMember]
        [DTOField("Automatic Number Generation")]
        public string AutomaticNumberGeneration
        {
            get { return _AutomaticNumberGeneration; }
            set { _AutomaticNumberGeneration = value; }
        }
        private string _SepCharacter;
        [DataMember]
        [DTOField("Separator Character")]
        public string SepCharacter
        {
            get { return _SepCharacter; }
            set { _SepCharacter = value; }
        }
        private string _AutoGeneratePrefix;
        [DataMember]
        [DTOField("Batch/Serial Number Prefix")]
        public string AutoGeneratePrefix
        {
            get { return _AutoGeneratePrefix; }
            set { _AutoGeneratePrefix = value; }
        }
        private int? _NextAvailableNumber;
        [DataMember]
        [DTOField("Next Available Number")]
        public int? NextAvailableNumber
        {
            get { return _NextAvailableNumber; }
            set { _NextAvailableNumber = value; }
        }
        private int? _AutoGeneratePadding;
        [DataMember]
        [DTOField("Padding Length")]
        public int? AutoGeneratePadding
        {
            get { return _AutoGeneratePadding; }
            set { _AutoGeneratePadding = value; }
        }
        /// <summary>
        /// Typed as object and not marked DataMember, so it is left out of the data contract and
        /// exists only on the in-memory instance.
        /// </summary>
        private object _UOMSageObject;
        public object UOMSageObject
        {
            get { return _UOMSageObject; }
            set { _UOMSageObject = value; }
        }
        /// <summary>
        /// Nullable and carried in the contract, but without a DTOField attribute; null stays
        /// distinct from an explicit false.
        /// </summary>
        private bool? _DeleteUnitsNotInCollection;
        [DataMember]
        public bool? DeleteUnitsNotInCollection
        {
            get { return _DeleteUnitsNotInCollection; }
            set { _DeleteUnitsNotInCollection = value; }
        }
        /// <summary>
        /// Get-only and marked IgnoreDataMember, so it is never serialised. The list is created on
        /// first read, and callers fill it through the returned reference because there is no
        /// setter.
        /// </summary>
        private List<object> _locationsToDelete;
        [IgnoreDataMember]
        public List<object> LocationsToDelete
        {
            get
            {
                if (_locationsToDelete == null)
                    _locationsToDelete = new List<object>();                
                return _locationsToDelete;
            }
        }

        /// <summary>
        /// BOMOption and BuiltOrBought are length-limited strings, and their setters store any
        /// value without checking it.
        /// </summary>
        private string _BOMOption;
        [DataMember]
        [DTOField("BOM Options", Length = 12)]
        public string BOMOption
        {
            get { return _BOMOption; }
            set { _BOMOption = value; }
        }
        private string _BuiltOrBought;
        [DataMember]
        [DTOField("Built/Bought", Length = 14)]
        public string BuiltOrBought
        {
            get { return _BuiltOrBought; }
            set { _BuiltOrBought = value; }
        }

        /// <summary>
        /// Referenced by its global-qualified name from the Stock sub-namespace; created empty on
        /// first read.
        /// </summary>
        private global::Prilelia.Sage200.Finance.Server.Types.Stock.ManufacturingDTO _manufacturingDTO;
        [DataMember]
        [DTOField("Manufacturing", SpecialProperties = SpecialProperties.NoCreate)]
        public global::Prilelia.Sage200.Finance.Server.Types.Stock.ManufacturingDTO ManufacturingDTO
        {
            get {
                if(_manufacturingDTO==null)
                    _manufacturingDTO =new global::Prilelia.Sage200.Finance.Server.Types.Stock.ManufacturingDTO();
                return _manufacturingDTO; }
            set { _manufacturingDTO = value; }
        }

        /// <summary>
        /// These three auto-properties carry DTOField but no DataMember, so the data contract omits
        /// them. TaxRate is held as text and TaxCodeShort as a nullable short.
        /// </summary>
        [DTOField("Tax Code")]
        public string TaxCode { get; set; }
        [DTOField("Tax Rate")]
        public string TaxRate { get; set; }
        [DTOField("Tax Code Number")]
        public short? TaxCodeShort { get; set; }

        /// <summary>
        /// Reference has no storage of its own and reads and writes Name, so an item's reference is
        /// its name; for example, setting Reference to "Widget" makes Name "Widget".
        /// </summary>
        public override string Reference
        {
            get
            {
                return this.Name;
            }

            set
            {
                this.Name = value;
            }
        }

        #endregion
    }
}
