using System.Collections.Generic;
using System.Runtime.Serialization;

using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types.Stock
{
    /// <summary>
    /// A DTO class that holds the manufacturing (MRP) settings of a stock item in Sage200
    /// </summary>
    [DataContract]
    public class ManufacturingDTO
    {
        #region Private data
        /// <summary>
        /// The Y/N fields are plain strings capped at Length 1 by DTOField; nothing here checks
        /// that the value is actually Y or N, and null stays possible.
        /// </summary>
        private string _CostHeading;
        private string _CanCancelWorksOrders;
        private string _CanCancelPurchaseOrders;
        private string _RecommendationLocation;
        /// <summary>
        /// Nullable numbers let "not set" differ from zero, for example a null minimum batch versus
        /// a minimum of 0.
        /// </summary>
        private decimal? _WorksOrderBatchMinQty;
        private decimal? _WorksOrderBatchMaxQty;
        private string _ApplyReorderLevelAfterMaximum;
        private string _MrpReplenishmentRulesType;
        /// <summary>
        /// The horizon is meaningful only with the Replenishment Levels method; under top-up it may
        /// be null and should not be relied on.
        /// </summary>
        private int? _ReplenishmentHorizonDays;
        /// <summary>
        /// Recommended quantities are raised in steps of this value, for example a multiple of 12
        /// turns a need of 30 into 36.
        /// </summary>
        private decimal? _MrpReplenishmentMultipleValue;
        private string _ReplenishmentLocation;
        /// <summary>
        /// ScrapPercent is taken as a percentage, so 5 means 5%, not 0.05; no range is enforced.
        /// </summary>
        private decimal? _ScrapPercent;
        private string _BulkIssue;
        /// <summary>
        /// A minimum of one day is stated but not enforced, so zero or negative values pass through
        /// untouched.
        /// </summary>
        private int? _AggregateDays;
        private string _Linked;
        /// <summary>
        /// DefaultWarehouse is the transferable name; DefaultSageWarehouse holds the matching Sage
        /// object on the server and the two are not kept in step here.
        /// </summary>
        private string _DefaultWarehouse;
        /// <summary>
        /// The three Sage-side members below are marked IgnoreDataMember, so they never travel to
        /// the client and are null or empty on any deserialised copy.
        /// </summary>
        private object _SageObject;
        private List<object> _SageWarhouses;
        private object _DefaultSageWarehouse;
        #endregion  // private data end

        #region Construction
        /// <summary>
        /// Constructor
        /// </summary>
        public ManufacturingDTO()
        {
            // SageWarhouses is created here so reading code can add warehouses without a null
            // check; the setter can still replace it with null.
            SageWarhouses = new List<object>();
        }
        #endregion  // Construction

        #region Public properties
        /// <summary>
        /// Variable cost heading
        /// </summary>
        [DataMember]
        [DTOField("Cost Heading", Length = 50)]
        public string CostHeading
        {
            get { return _CostHeading; }
            set { _CostHeading = value; }
        }

        /// <summary>
        /// Can MRP cancel works ("off-sheet") orders ? (Y/N)
        /// </summary>
        [DataMember]
        [DTOField("MRP can cancel Work Orders(Y/N)?", Length = 1)]
        public string CanCancelWorksOrders
        {
            get { return _CanCancelWorksOrders; }
            set { _CanCancelWorksOrders = value; }
        }

        /// <summary>
        /// Can MRP cancel purchase ("on-sheet") orders ? (Y/N)
        /// </summary>
        [DataMember]
        [DTOField("MRP can cancel Purchase Orders(Y/N)?", Length = 1)]
        public string CanCancelPurchaseOrders
        {
            get { return _CanCancelPurchaseOrders; }
            set { _CanCancelPurchaseOrders = value; }
        }

        /// <summary>
        /// Location for MRP recomendations
        /// </summary>
        [DataMember]
        [DTOField("MRP make recommendation location")]
        public string RecommendationLocation
        {
            get { return _RecommendationLocation; }
            set { _RecommendationLocation = value; }
        }

        /// <summary>
        /// Only applies to batch build - minimum quantity to be built. This figure is the responsibility of the user.
        /// </summary>
        [DataMember]
        [DTOField("Minimum batch quantity")]
        public decimal? WorksOrderBatchMinQty
        {
            get { return _WorksOrderBatchMinQty; }
            set { _WorksOrderBatchMinQty = value; }
        }

        /// <summary>
        /// Only applies to batch build - maximum quantity to be built. This figure is the responsibility of the user.
        /// </summary>
        [DataMember]
        [DTOField("Maximum batch quantity")]
        public decimal? WorksOrderBatchMaxQty
        {
            get { return _WorksOrderBatchMaxQty; }
            set { _WorksOrderBatchMaxQty = value; }
        }

        /// <summary>
        /// If maximum is exceeded, should the reorder level still be applied. This will avoid overbuild if the reorder level has been taken into account in specified
        /// maximum.
        /// </summary>
        [DataMember]
        [DTOField("Reapply reorder rule on recommendation(Y/N)?", Length = 1)]
        public string ApplyReorderLevelAfterMaximum
        {
            get { return _ApplyReorderLevelAfterMaximum; }
            set { _ApplyReorderLevelAfterMaximum = value; }
        }

        /// <summary>
        /// Use replenishment levels or top-up to a value in the Store (MRP - Replenishment) screen.
        /// </summary>
        [DataMember]
        [DTOField("MRP replenishment options", Length = 25)]
        public string MrpReplenishmentRulesType
        {
            get { return _MrpReplenishmentRulesType; }
            set { _MrpReplenishmentRulesType = value; }
        }

        /// <summary>
        /// When the Replenishment Levels calculation method is being used, this field must be set. If Store is set to top up to a value this field is hidden.
        /// </summary>
        [DataMember]
        [DTOField("Replenishment horizon (days)")]
        public int? ReplenishmentHorizonDays
        {
            get { return _ReplenishmentHorizonDays; }
            set { _ReplenishmentHorizonDays = value; }
        }

        /// <summary>
        ///  If recommendation quantities need to be increased in a multiple, then this value can be added to multiply against the total quantities picked for the period.
        ///  This would commonly be used when purchasing to have a minimum amount of packs.
        /// </summary>
        [DataMember]
        [DTOField("Multiple quantities")]
        public decimal? MrpReplenishmentMultipleValue
        {
            get { return _MrpReplenishmentMultipleValue; }
            set { _MrpReplenishmentMultipleValue = value; }
        }

        /// <summary>
        /// Location for MRP component replenishment
        /// </summary>
        [DataMember]
        [DTOField("MRP component replenishment", Length = 20)]
        public string ReplenishmentLocation
        {
            get { return _ReplenishmentLocation; }
            set { _ReplenishmentLocation = value; }
        }

        /// <summary>
        /// Scrap percentage for this item
        /// </summary>
        [DataMember]
        [DTOField("Scrap percentage")]
        public decimal? ScrapPercent
        {
            get { return _ScrapPercent; }
            set { _ScrapPercent = value; }
        }

        /// <summary>
        /// Bulk issue of supplied item per unit of manufacture (Y/N)
        /// </summary>
        [DataMember]
        [DTOField("Bulk issue(Y/N)?", Length = 1)]
        public string BulkIssue
        {
            get { return _BulkIssue; }
            set { _BulkIssue = value; }
        }

        /// <summary>
        /// Aggregate days demand by value if required. Minimum is one day.
        /// </summary>
        [DataMember]
        [DTOField("Aggregate demand (days)")]
        public int? AggregateDays
        {
            get { return _AggregateDays; }
            set { _AggregateDays = value; }
        }

        /// <summary>
        /// Allow linked stock under MRP (Y/N)
        /// </summary>
        [DataMember]
        [DTOField("Allow linked under MRP(Y/N)?", Length = 1)]
        public string Linked
        {
            get { return _Linked; }
            set { _Linked = value; }
        }

        /// <summary>
        /// Location for all quantities held
        /// </summary>
        [DataMember]
        [DTOField("Default Warehouse", Length = 20)]
        public string DefaultWarehouse
        {
            get { return _DefaultWarehouse; }
            set { _DefaultWarehouse = value; }
        }

        /// <summary>
        /// Sage200 StockItemOptionalFields record. Used for writing data
        /// </summary>
        [IgnoreDataMember]
        public object SageObject
        {
            get { return _SageObject; }
            set { _SageObject = value; }
        }

        /// <summary>
        /// List of Sage200 Warehouses. Used for reading Warehouse data
        /// </summary>
        [IgnoreDataMember]
        public List<object> SageWarhouses
        {
            get { return _SageWarhouses; }
            set { _SageWarhouses = value; }
        }

        /// <summary>
        /// Default Sage200 Warehouse. Used for reading and writing data
        /// </summary>
        [IgnoreDataMember]
        public object DefaultSageWarehouse
        {
            get { return _DefaultSageWarehouse; }
            set { _DefaultSageWarehouse = value; }
        }

        // Is this detail record updated ?
        bool _IsDirty;

        /// <summary>
        /// Nothing in this class sets IsDirty; property setters leave it unchanged, so whoever
        /// edits the values must set it for the record to count as updated.
        /// </summary>
        public bool IsDirty
        {
            get { return _IsDirty; }
            set { _IsDirty = value; }
        }
        #endregion  // public properties end 
    }
}
