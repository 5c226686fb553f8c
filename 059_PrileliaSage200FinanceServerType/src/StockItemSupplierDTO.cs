/*
 * One stock item as offered by one supplier. It carries supplier and stock identifiers, lead time,
 * order quantities, list and last order prices, landed cost figures and a nested
 * StockItemOrderHistoryDTO. StockItemSupplierList holds these rows under a SupplierPriceListDTO.
 * The scalar properties are plain virtual wrappers over fields, so a subclass can override any of
 * them. OrderHistory is not virtual and is built lazily, and the nullable numeric and date types
 * keep absent values apart from zero.
 */
namespace Prilelia.Sage200.Finance.Server.Types
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Runtime.Serialization;
    using Prilelia.Sage200.Server.Types;
    using Prilelia.DTO.Base.Attributes;
    using System.ComponentModel;

    [DataContract]
    public class StockItemSupplierDTO : ExtendedBusinessDTO
    {
        private string _Supplier;
        private string _AccountName;
        private string _StockItemCode;
        private string _StockName;
        private string _SupplierStockCode;
        private decimal? _LeadTime;
        private string _LeadTimeUnit;
        private decimal? _UsualOrderQuantity;
        private decimal? _MinimumOrderQuantity;
        private decimal? _ListPrice;
        private DateTime? _ListPriceExpiryDate;
        private string _PriceSource;
        private decimal? _LastOrderPrice;
        private string _LandedCost;
        private decimal? _LandedCostsPercentage;
        private decimal? _LandedCostsValue;
        private StockItemOrderHistoryDTO _stockItemOrderHistoryDTO;

        public StockItemSupplierDTO()
        {
        }

        /// <summary>
        /// Supplier carries a System.ComponentModel Description attribute where the other scalar
        /// properties here carry DTOField.
        /// </summary>
        [DataMember]
        [Description("Suppliers Code")]
        public virtual string Supplier
        {
            get { return _Supplier; }
            set { _Supplier = value; }
        }

        [DataMember]
        [DTOField("Account Name")]
        public virtual string AccountName
        {
            get { return _AccountName; }
            set { _AccountName = value; }
        }

        /// <summary>
        /// StockItemCode carries the SpecialProperties.Key flag. The supplier fields carry no such
        /// flag, so the key marking rests on the stock code alone.
        /// </summary>
        [DataMember]
        [DTOField("Stock Code", SpecialProperties.Key)]
        public virtual string StockItemCode
        {
            get { return _StockItemCode; }
            set { _StockItemCode = value; }
        }

        [DataMember]
        [DTOField("Stock Name")]
        public virtual string StockName
        {
            get { return _StockName; }
            set { _StockName = value; }
        }

        [DataMember]
        [DTOField("Supplier Stock Code")]
        public virtual string SupplierStockCode
        {
            get { return _SupplierStockCode; }
            set { _SupplierStockCode = value; }
        }

        /// <summary>
        /// LeadTime is a decimal paired with the free-text LeadTimeUnit. Nothing here converts or
        /// validates the unit, so a value of 2 means nothing without its unit string.
        /// </summary>
        [DataMember]
        [DTOField("Lead Time")]
        public virtual decimal? LeadTime
        {
            get { return _LeadTime; }
            set { _LeadTime = value; }
        }

        [DataMember]
        [DTOField("Lead Time Unit")]
        public virtual string LeadTimeUnit
        {
            get { return _LeadTimeUnit; }
            set { _LeadTimeUnit = value; }
        }

        /// <summary>
        /// The usual and minimum order quantities are stored independently; no check keeps
        /// UsualOrderQuantity at or above MinimumOrderQuantity.
        /// </summary>
        [DataMember]
        [DTOField("Usual Order Quantity")]
        public virtual decimal? UsualOrderQuantity
        {
            get { return _UsualOrderQuantity; }
            set { _UsualOrderQuantity = value; }
        }

        [DataMember]
        [DTOField("Minimum Order Quantity")]
        public virtual decimal? MinimumOrderQuantity
        {
            get { return _MinimumOrderQuantity; }
            set { _MinimumOrderQuantity = value; }
        }

        [DataMember]
        [DTOField("List Price")]
        public virtual decimal? ListPrice
        {
            get { return _ListPrice; }
            set { _ListPrice = value; }
        }

        /// <summary>
        /// The expiry date is never compared with the current date here, so an expired ListPrice is
        /// still returned as set.
        /// </summary>
        [DataMember]
        [DTOField("List Price Expiry Date")]
        public virtual DateTime? ListPriceExpiryDate
        {
            get { return _ListPriceExpiryDate; }
            set { _ListPriceExpiryDate = value; }
        }

        [DataMember]
        [DTOField("Price Source")]
        public virtual string PriceSource
        {
            get { return _PriceSource; }
            set { _PriceSource = value; }
        }

        [DataMember]
        [DTOField("Last Order Price")]
        public virtual decimal? LastOrderPrice
        {
            get { return _LastOrderPrice; }
            set { _LastOrderPrice = value; }
        }

        /// <summary>
        /// LandedCost is a string, while the percentage and value beside it are decimals. This
        /// class does not keep the three consistent with one another.
        /// </summary>
        [DataMember]
        [DTOField("Landed Cost")]
        public virtual string LandedCost
        {
            get { return _LandedCost; }
            set { _LandedCost = value; }
        }

        [DataMember]
        [DTOField("Landed Costs Percentage")]
        public virtual decimal? LandedCostsPercentage
        {
            get { return _LandedCostsPercentage; }
            set { _LandedCostsPercentage = value; }
        }

        [DataMember]
        [DTOField("Landed Costs Value")] 
        public virtual decimal? LandedCostsValue
        {
            get { return _LandedCostsValue; }
            set { _LandedCostsValue = value; }
        }

        /// <summary>
        /// The getter creates an empty StockItemOrderHistoryDTO when none is set, so callers can
        /// write OrderHistory.LastOrderDate without a null check. The setter accepts null, and the
        /// next read replaces it with a new empty instance.
        /// </summary>
        [DataMember]
        [DTOField("Recurring date(s)", SpecialProperties.All)]
        public StockItemOrderHistoryDTO OrderHistory
        {
            get
            {
                if (_stockItemOrderHistoryDTO == null) { _stockItemOrderHistoryDTO = new StockItemOrderHistoryDTO(); }

                return _stockItemOrderHistoryDTO;
            }
            set { _stockItemOrderHistoryDTO = value; }
        }
    }
}
