/*
 * Defines the roots of the purchase-order trees. PurchaseOrderBaseDTO owns a list of purchase
 * orders and POReturnBaseDTO a list of returns. Both lists are created lazily, re-parented on
 * assignment and exposed as Children. POBaseDTOBase is the shared base, adding a flag and a
 * serialized Timings string.
 */
using Prilelia.DTO.Base.Attributes;
using System.Runtime.Serialization;
using System;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.PurchaseOrder
{
    [DataContract]
	public class PurchaseOrderBaseDTO : POBaseDTOBase
    {
		public PurchaseOrderBaseDTO()
		{ }

        [DataMember]
        [DTOField("Purchase Orders", SpecialProperties.Link)]
        public PurchaseOrderList PurchaseOrderList
        {
            get
            {
                if (_purchaseOrderList == null)
                {
                    _purchaseOrderList = new PurchaseOrderList(this);
                }
                return _purchaseOrderList;
            }
            // Assignment re-parents the incoming list to this root, so its orders resolve their
            // parent through it. A null value fails at SetParent.
            set
            {
                _purchaseOrderList = value;
                _purchaseOrderList.SetParent(this);
            }
        }
        PurchaseOrderList _purchaseOrderList;

        public override IChildrenList Children
        {
            get { return PurchaseOrderList; }
            set { throw new NotImplementedException(); }
        }
    }

    [DataContract]
    public class POReturnBaseDTO : POBaseDTOBase
    {
        public POReturnBaseDTO()
        { }

        /// <summary>
        /// Exposes the returns list under the name PurchaseOrderList, the same name the
        /// purchase-order root uses.
        /// </summary>
        [DataMember]
        [DTOField("PO Returns", SpecialProperties.Link)]
        public POReturnsList PurchaseOrderList
        {
            get
            {
                if (_poReturnsList == null)
                {
                    _poReturnsList = new POReturnsList(this);
                }
                return _poReturnsList;
            }
            set
            {
                // As on the purchase-order root, the list must not be null because SetParent runs
                // on it at once.
                _poReturnsList = value;
                _poReturnsList.SetParent(this);
            }
        }
        POReturnsList _poReturnsList;

        public override IChildrenList Children
        {
            get { return PurchaseOrderList; }
            set { throw new NotImplementedException(); }
        }
    }

    [DataContract]
	public class POBaseDTOBase : ExtendedMainBusinessDTO, OrderProcessing.IOrderBaseDTO
    {
		public POBaseDTOBase()
		{ }

        /// <summary>
        /// Has no DataMember attribute, so under this class's DataContract it is left out of
        /// serialized data.
        /// </summary>
        public bool DeleteAllMissingLines { get; set; }

        [DataMember]
        public string Timings { get { return _Timings; } set { _Timings = value; } }
        private string _Timings;
    }

}
