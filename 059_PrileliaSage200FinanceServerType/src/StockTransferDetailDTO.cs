/*
 * Detail lines of a stock transfer and the serializable list that holds them under their header.
 * StockTransferDetailList is a BusinessListBase of StockTransferDetailDTO. Its public constructor
 * passes the owning StockTransferDTO to SetParent, and StockTransferDTO uses it when it creates
 * its list lazily. Each line carries a batch or serial number, dates, quantities, a supplier and
 * an allocation flag. Every non-string field is nullable, so an unknown value stays distinct from
 * a default.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [CollectionDataContract]
    public class StockTransferDetailList : BusinessListBase<StockTransferDetailDTO>
    {
        /// <summary>
        /// A list made through this constructor has no parent until it is passed to
        /// StockTransferDTO.StockTransferDetailList's setter, which calls SetParent.
        /// </summary>
        protected StockTransferDetailList()
        { }
        public StockTransferDetailList(StockTransferDTO parent)
        {
            SetParent(parent);
        }
    }
    
    [DataContract]
    public class StockTransferDetailDTO : ExtendedMainBusinessDTO
    {
        public StockTransferDetailDTO()
        {

        }
        
        private string _BatchSerialNumber;
        [DataMember]
        [DTOField("Batch/Serial No")]
        public string BatchSerialNumber
        {
            get => _BatchSerialNumber;
            set => _BatchSerialNumber = value;
        }

        /// <summary>
        /// SellBy, Received and UseBy are independent nullable dates. No order between them, such
        /// as Received before UseBy, is checked here.
        /// </summary>
        private DateTime? _SellBy;
        [DataMember]
        [DTOField("Sell By")]
        public DateTime? SellBy
        {
            get => _SellBy;
            set => _SellBy = value;
        }

        /// <summary>
        /// Quantity and QuantityAvailable are not compared, so a line can hold 12 against an
        /// available 5. Null means not given, which is not the same as 0.
        /// </summary>
        private decimal? _Quantity;
        [DataMember]
        [DTOField("Quantity")]
        public decimal? Quantity
        {
            get => _Quantity;
            set => _Quantity = value;
        }

        private decimal? _QuantityAvailable;
        [DataMember]
        [DTOField("Quantity Available")]
        public decimal? QuantityAvailable
        {
            get => _QuantityAvailable;
            set => _QuantityAvailable = value;
        }
        
        private string _Supplier;                                       
        [DataMember]                                                 
        [DTOField("Supplier")]
        public string Supplier                                       
        {                                                               
            get => _Supplier; 
            set => _Supplier = value;
        }

        private DateTime? _Received;                                       
        [DataMember]                                                 
        [DTOField("Received")]
        public DateTime? Received                                       
        {                                                               
            get => _Received; 
            set => _Received = value;
        }

        private DateTime? _UseBy;                                       
        [DataMember]                                                 
        [DTOField("Use By")]
        public DateTime? UseBy                                       
        {                                                               
            get => _UseBy; 
            set => _UseBy = value;
        }

        /// <summary>
        /// The bool? gives three states: true, false, and null for not stated.
        /// </summary>
        private bool? _Allocated;                                       
        [DataMember]                                                 
        [DTOField("Allocated")]
        public bool? Allocated                                       
        {                                                               
            get => _Allocated; 
            set => _Allocated = value;
        }
    }
}
