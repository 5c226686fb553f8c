/*
 * Describes a purchase order header and links it into a tree of objects. PurchaseOrderDTOBase adds
 * the order number and originator to OrderDTO and requires derived types to expose a parent.
 * PurchaseOrderDTO supplies that parent by casting the parent of the list it sits in, and it
 * exposes its detail lines as its children. Reading PurchaseOrderDetailList creates the list on
 * first use with this header as parent, so the header is wired down to its lines and up to its
 * PurchaseOrderBaseDTO.
 */
using System;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header
{
    #region Business Object Support

    /// <summary>
    /// Abstract, so every concrete header must say how it reaches its POBaseDTOBase parent.
    /// </summary>
    [DataContract]
    public abstract class PurchaseOrderDTOBase : OrderDTO
    {
        protected PurchaseOrderDTOBase() { }

        private string _AccountDocumentNo;
        [DataMember]
        [DTOField("Order Number", 50)]
        public override string AccountDocumentNo
        {
            get { return _AccountDocumentNo; }
            set
            {
                _AccountDocumentNo = value;
            }
        }

        private string _OrderOriginator;
        [DataMember]
        [DTOField("Order Originator")]
        public string OrderOriginator
        {
            get { return _OrderOriginator; }
            set
            {
                _OrderOriginator = value;
            }
        }
        /// <summary>
        /// Carries no DataMember, so the upward link is not serialized; derived types compute it
        /// from the object graph.
        /// </summary>
        public abstract POBaseDTOBase Parent { get; }

    }

    [DataContract]
    public class PurchaseOrderDTO : PurchaseOrderDTOBase
    {
        public PurchaseOrderDTO() { }

        private string _SupplyFrom;
        [DataMember]
        [DTOField("Supply To", 20)]
        public override string SupplyFrom
        {
            get { return _SupplyFrom; }
            set
            {
                _SupplyFrom = value;
            }
        }

        private Detail.PurchaseOrderDetailList _purchaseOrderDetailList;
        [DataMember]
        [DTOField("Purchase Order Detail Lines", SpecialProperties.IsArray)]
        public Detail.PurchaseOrderDetailList PurchaseOrderDetailList
        {
            // The list is created on first read with this header as parent, so the getter never
            // returns null, even when deserialization left the field empty.
            get
            {
                if (_purchaseOrderDetailList == null)
                    _purchaseOrderDetailList = new PurchaseOrderDetailList(this);
                return _purchaseOrderDetailList;
            }
            // Assigning a list re-parents it to this header, and a null value throws at SetParent.
            set
            {
                _purchaseOrderDetailList = value;
                _purchaseOrderDetailList.SetParent(this);
            }
        }

        /// <summary>
        /// Excluded from serialization so the upward link is not written out. The explicit cast
        /// throws InvalidCastException when the containing list's parent is not a
        /// PurchaseOrderBaseDTO.
        /// </summary>
        [IgnoreDataMember]
        public PurchaseOrderBaseDTO PurchaseOrderBaseDTO
        {
            get { return (PurchaseOrderBaseDTO)(ParentList.Parent); }
        }

        public override POBaseDTOBase Parent
        {
            get
            {
                return PurchaseOrderBaseDTO;
            }
        }

        /// <summary>
        /// Children hands out the lazily built detail list, so it also never returns null. Its
        /// setter always throws, so the lines can only be replaced through PurchaseOrderDetailList.
        /// </summary>
        public override IChildrenList Children
        {
            get
            {
                return PurchaseOrderDetailList;
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Same label and length as the member of this name on POReturnDetailDTO, but stored
        /// separately from it.
        /// </summary>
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

    }
    #endregion
}
