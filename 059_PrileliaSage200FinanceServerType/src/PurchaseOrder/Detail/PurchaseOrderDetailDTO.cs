/*
 * Carries purchase order lines as data contracts. PurchaseOrderDetailDTO extends the shared order
 * item with buying unit and price, part reference, landed cost, received and returned quantities,
 * and a list of delivery date and quantity pairs held as MultipleDatesDTO elements.
 * POReturnDetailDTO adds the order number, quantity and line number that a return line points back
 * to. PurchaseOrderDetailList and POReturnDetailList hold the lines, and their parent-taking
 * constructors register the header through SetParent so that lines sit under their order. Only
 * members marked DataMember pass through the DataContractSerializer.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail
{
    #region Business Object Support

    /// <summary>
    /// One delivery date with a quantity due on it. Both are nullable, so an entry can carry a date
    /// without a quantity or the other way round, and nothing here checks that they come in pairs.
    /// </summary>
    [DataContract]
    public class MultipleDatesDTO : IArrayElement
    {
        private Nullable<System.DateTime> _DeliveryDate;
        [DataMember]
        [DTOField("Delivery Date")]
        public Nullable<System.DateTime> DeliveryDate
        {
            get { return _DeliveryDate; }
            set
            {
                _DeliveryDate = value;
            }
        }

        private Nullable<int> _Quantity;
        [DataMember]
        [DTOField("Quantity To Deliver")]
        public Nullable<int> Quantity
        {
            get { return _Quantity; }
            set
            {
                _Quantity = value;
            }
        }

        /// <summary>
        /// ArrayOffset carries no DataMember, so the DataContractSerializer drops it and a
        /// deserialized element reads 0 until something sets it again.
        /// </summary>
        public int ArrayOffset { get; set; }
    }

    /// <summary>
    /// A return line has every purchase order line member plus three members tied to an originating
    /// order: its number, its line quantity and its line number, all flagged IsCalculated.
    /// </summary>
    [DataContract]
    public class POReturnDetailDTO : PurchaseOrderDetailDTO
    {
        public POReturnDetailDTO() { }

        /// <summary>
        /// ReturnsPurchaseOrderQty shares the label "Order Line Quantity" with the inherited
        /// PurchaseReturnQuantity, but the two have separate backing fields, so setting one leaves
        /// the other unchanged.
        /// </summary>
        private Nullable<double> _ReturnsPurchaseOrderQty;
        [DataMember]
        [DTOField("Order Line Quantity", SpecialProperties = SpecialProperties.IsCalculated)]
        public Nullable<double> ReturnsPurchaseOrderQty
        {
            get { return _ReturnsPurchaseOrderQty; }
            set
            {
                _ReturnsPurchaseOrderQty = value;
            }
        }

        private string _ReturnsPurchaseOrderNo;
        [DataMember]
        [DTOField("Order Number", Length = 30, SpecialProperties = SpecialProperties.IsCalculated)]
        public string ReturnsPurchaseOrderNo
        {
            get { return _ReturnsPurchaseOrderNo; }
            set
            {
                _ReturnsPurchaseOrderNo = value;
            }
        }

        /// <summary>
        /// OriginalLineNumber is a plain int, so an unset value reads 0 rather than null, and
        /// callers can't tell an unset value from a line numbered 0.
        /// </summary>
        private int _OriginalLineNumber;
        [DataMember]
        [DTOField("Original order line number", SpecialProperties = SpecialProperties.IsCalculated)]
        public int OriginalLineNumber
        {
            get { return _OriginalLineNumber; }
            set
            {
                _OriginalLineNumber = value;
            }
        }
    }

    /// <summary>
    /// A purchase order line extends OrderStandardItemDTO, replaces Unit and UnitPrice with its own
    /// buying-unit fields and adds the purchase-only members.
    /// </summary>
    [DataContract]
    public class PurchaseOrderDetailDTO : OrderStandardItemDTO
    {
        #region Constructors
        /// <summary>
        /// The constructor makes an empty list so a newly built line can take delivery dates at
        /// once. The DataContractSerializer skips constructors, so after deserialization the list
        /// is whatever the payload held, which is null when the member was absent.
        /// </summary>
        public PurchaseOrderDetailDTO()
        {
            MultipleDeliveryDates = new List<MultipleDatesDTO>();
        }
        #endregion

        private string _PartReference;
        [DataMember]
        [DTOField("Part Reference")]
        public string PartReference
        {
            get { return _PartReference; }
            set
            {
                _PartReference = value;
            }
        }

        /// <summary>
        /// The setter takes the list as given, null included, and no element count is checked here.
        /// </summary>
        private List<MultipleDatesDTO> _MultipleDeliveryDates;
        [DataMember]
        [DTOFieldArray("Multiple Delivery Dates", 8)]
        public List<MultipleDatesDTO> MultipleDeliveryDates
        {
            get { return _MultipleDeliveryDates; }
            set
            {
                _MultipleDeliveryDates = value;
            }
        }

        /// <summary>
        /// Unit and UnitPrice override the base members with fields of their own. Through virtual
        /// dispatch, reads and writes made through an OrderStandardItemDTO reference also land in
        /// these fields.
        /// </summary>
        private string _Unit;
        [DataMember]
        [DTOField("Buying Units")]
        public override string Unit
        {
            get { return _Unit; }
            set
            {
                _Unit = value;
            }
        }

        private Nullable<decimal> _UnitPrice;
        [DataMember]
        [DTOField("Buying Unit Price")]
        public override Nullable<decimal> UnitPrice
        {
            get { return _UnitPrice; }
            set
            {
                _UnitPrice = value;
            }
        }

        /// <summary>
        /// LandedCostType and LandedCostValue are stored independently, and nothing here ties a
        /// value to a type.
        /// </summary>
        private string _LandedCostType;
        [DataMember]
        [DTOField("Landed Cost Type")]
        public string LandedCostType
        {
            get { return _LandedCostType; }
            set
            {
                _LandedCostType = value;
            }
        }

        private Nullable<decimal> _LandedCostValue;
        [DataMember]
        [DTOField("Landed Cost Value")]
        public Nullable<decimal> LandedCostValue
        {
            get { return _LandedCostValue; }
            set
            {
                _LandedCostValue = value;
            }
        }

        /// <summary>
        /// The received and returned quantities are double? while prices and landed cost are
        /// decimal?. Quantities can therefore carry fractions, but they are subject to binary
        /// rounding.
        /// </summary>
        private Nullable<double> _ReceiptReturnQuantity;
        [DataMember]
        [DTOField("Received Quantity", SpecialProperties = SpecialProperties.IsCalculated)]
        public Nullable<double> ReceiptReturnQuantity
        {
            get { return _ReceiptReturnQuantity; }
            set
            {
                _ReceiptReturnQuantity = value;
            }
        }

        private Nullable<double> _PurchaseReturnQuantity;
        [DataMember]
        [DTOField("Order Line Quantity", SpecialProperties = SpecialProperties.IsCalculated)]
        public Nullable<double> PurchaseReturnQuantity
        {
            get { return _PurchaseReturnQuantity; }
            set
            {
                _PurchaseReturnQuantity = value;
            }
        }
    }
    #endregion

    #region Business Object supports


    /// <summary>
    /// The parameterless constructor leaves no parent set. The constructor taking a POReturnDTO
    /// links the list to that header through SetParent.
    /// </summary>
    [CollectionDataContract]
    public class POReturnDetailList : BusinessListBase<POReturnDetailDTO>
    {
        public POReturnDetailList() { }
        public POReturnDetailList(POReturnDTO parent)
        {
            SetParent(parent);
        }
    }

    /// <summary>
    /// Same pattern as POReturnDetailList: only the PurchaseOrderDTO constructor sets a parent.
    /// </summary>
    [CollectionDataContract]
    public class PurchaseOrderDetailList : BusinessListBase<PurchaseOrderDetailDTO>
    {
        public PurchaseOrderDetailList() { }
        public PurchaseOrderDetailList(PurchaseOrderDTO parent)
        {
            SetParent(parent);
        }
    }

    #endregion
}
