/*
 * Purchase order history figures for a stock item, carried under StockItemSupplierDTO through its
 * OrderHistory property. Every value is nullable, so a missing figure stays null instead of
 * reading as zero or a default date. No property computes or checks anything.
 */
namespace Prilelia.Sage200.Finance.Server.Types
{
    using System;
    using System.Runtime.Serialization;
    using Prilelia.Sage200.Server.Types;
    using Prilelia.DTO.Base.Attributes;
    
    [DataContract]
    public class StockItemOrderHistoryDTO
    {
        /// <summary>
        /// Year-to-date figures are stored as given; nothing here resets them or adds to them
        /// across years.
        /// </summary>
        private decimal? _QuantityYearToDate;
        private decimal? _ValueYearToDate;
        private decimal? _LastOrderPrice;
        private decimal? _LastOrderQuantity;
        /// <summary>
        /// DateTime? keeps an unknown last order date distinct from DateTime.MinValue.
        /// </summary>
        private DateTime? _LastOrderDate;
        /// <summary>
        /// CurrentlyOnOrder is a decimal like the other quantities, so fractional quantities pass
        /// through unchanged.
        /// </summary>
        private decimal? _CurrentlyOnOrder;

        public StockItemOrderHistoryDTO()
        { }

        [DataMember]
        [DTOField("Quantity Year To Date")]
        public decimal? QuantityYearToDate
        {
            get { return _QuantityYearToDate; }
            set { _QuantityYearToDate = value; }
        }

        [DataMember]
        [DTOField("Value Year To Date")]
        public decimal? ValueYearToDate
        {
            get { return _ValueYearToDate; }
            set { _ValueYearToDate = value; }
        }

        [DataMember]
        [DTOField("LastOrderPrice")]
        public decimal? LastOrderPrice
        {
            get { return _LastOrderPrice; }
            set { _LastOrderPrice = value; }
        }

        [DataMember]
        [DTOField("Last Order Quantity")]
        public decimal? LastOrderQuantity
        {
            get { return _LastOrderQuantity; }
            set { _LastOrderQuantity = value; }
        }

        [DataMember]
        [DTOField("Last Order Date")]
        public DateTime? LastOrderDate
        {
            get { return _LastOrderDate; }
            set { _LastOrderDate = value; }
        }

        [DataMember]
        [DTOField("Currently On Order")]
        public decimal? CurrentlyOnOrder
        {
            get { return _CurrentlyOnOrder; }
            set { _CurrentlyOnOrder = value; }
        }

    }
}
