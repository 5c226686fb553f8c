/*
 * One payment in a CBPaymentList that owns a CBPaymentDetailList of lines, created on first read
 * and reached through CBPaymentDetailList or Children.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.CashBook.CBPayments
{
    [DataContract]
    public class CBPaymentDTO:CBReceipts.CBCommonDTO
    {
        private CBPaymentDetailList _detailsList;
        public override Prilelia.DTO.Base.Core.IChildrenList Children
        {   
            get { return CBPaymentDetailList; }
            // Values assigned through Children are discarded, so replace the lines only through
            // the CBPaymentDetailList setter, which also calls SetParent.
            set { ; }
        }

        public CBPaymentDTO()
            :base()
        {
            // Left null so that the getter builds the list with this payment as its parent on
            // first read.
            _detailsList = null;
        }

        [DataMember]
        [DTOField("Nominal Taxable Receipt", SpecialProperties.ChildList)]
        public CBPaymentDetailList CBPaymentDetailList
        {
            get
            {
                if (_detailsList == null)
                {
                    _detailsList = new CBPaymentDetailList(this);
                }
                return _detailsList;
            }
            set
            {
                _detailsList = value;
                // The new list must be non-null, since SetParent is called on it right after it is
                // stored.
                _detailsList.SetParent(this);
            }
        }
        
    }
}
