/*
 * Top of a receipt tree: holds a CBReceiptList, created on first use and exposed as both
 * CBReceiptList and Children, in the same way as CBPaymentBaseDTO.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;
using System.Runtime.Serialization;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts
{
    [DataContract]
    public class CBReceiptBaseDTO : CBCommonDTOBase
    {
        /// <summary>
        /// Null until first read or assignment; on first read the getter creates it with this DTO
        /// as its parent.
        /// </summary>
        private CBReceiptList _cbReceiptList;

        /// <summary>
        /// CBReceipt
        /// </summary>
        [DataMember]
        [DTOField("Cash Book Items", SpecialProperties.ChildList)]
        public CBReceiptList CBReceiptList
        {
            get
            {
                if (_cbReceiptList == null)
                {
                    _cbReceiptList = new CBReceiptList(this);
                }
                return _cbReceiptList;
            }
            set
            {
                _cbReceiptList = value;
                // The value must be non-null, since SetParent is called on it at once.
                _cbReceiptList.SetParent(this);
            }
        }

        public override IChildrenList Children
        {
            get { return CBReceiptList; }
            // Stores the value without calling SetParent, and a list of any other type fails the
            // cast with InvalidCastException.
            set { _cbReceiptList = (CBReceiptList)value; }
        }

    }
}
