/*
 * Top of a payment tree: holds a CBPaymentList of CBPaymentDTO items, created on first use and
 * exposed through both CBPaymentList and Children.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;
using System.Runtime.Serialization;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types.CashBook.CBPayments
{
    [DataContract]
    public class CBPaymentBaseDTO : CBReceipts.CBCommonDTOBase
    {
        /// <summary>
        /// Null until CBPaymentList or Children is first read, or until a list is assigned.
        /// </summary>
        private CBPaymentList _cbReceiptList;

        /// <summary>
        /// CBPayment
        /// </summary>
        [DataMember]
        [DTOField("Cash Book Items", SpecialProperties.ChildList)]
        public CBPaymentList CBPaymentList
        {
            get
            {
                if (_cbReceiptList == null)
                {
                    _cbReceiptList = new CBPaymentList(this);
                }
                return _cbReceiptList;
            }
            set
            {
                // The assigned list must not be null, because SetParent is called on it straight
                // away.
                _cbReceiptList = value;
                _cbReceiptList.SetParent(this);
            }
        }

        public override IChildrenList Children
        {
            get { return CBPaymentList; }
            // Unlike the CBPaymentList setter, this stores the value without calling SetParent,
            // and a value that is not a CBPaymentList throws InvalidCastException.
            set {_cbReceiptList = (CBPaymentList)value; }
        }
    }
}
