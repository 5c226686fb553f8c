/*
 * One receipt, based on CBCommonDTO, that owns a CBReceiptDetailList of CBReceiptDetailDTO lines,
 * created on first read and reached through CBReceiptDetailList or Children.
 */
using Prilelia.DTO.Base.Attributes;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts
{
    [DataContract]
    public class CBReceiptDTO : CBCommonDTO
    {
        private CBReceiptDetailList _cbReceiptDetailList;
        public override Prilelia.DTO.Base.Core.IChildrenList Children
        {   
            get { return CBReceiptDetailList; }
            // Values assigned through Children are discarded, so use the CBReceiptDetailList
            // setter to replace the lines.
            set { ; }
        }

        public CBReceiptDTO()
            :base()
        {
            // Left null so that the first read creates the list with this receipt as its parent.
            _cbReceiptDetailList = null;
        }

        [DataMember]
        [DTOField("Nominal Taxable Receipt", SpecialProperties.ChildList)]
        public CBReceiptDetailList CBReceiptDetailList
        {
            get
            {
                if (_cbReceiptDetailList == null)
                {
                    _cbReceiptDetailList = new CBReceiptDetailList(this);
                }
                return _cbReceiptDetailList;
            }
            set
            {
                _cbReceiptDetailList = value;
                // The new list must be non-null, since SetParent is called on it right after it is
                // stored.
                _cbReceiptDetailList.SetParent(this);
            }
        }
        
    }
}
