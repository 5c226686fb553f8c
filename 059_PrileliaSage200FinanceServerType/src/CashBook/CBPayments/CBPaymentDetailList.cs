/*
 * Collection of CBPaymentDetailDTO lines whose public constructor passes the owning CBPaymentDTO
 * to SetParent.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types.CashBook.CBPayments
{
    [CollectionDataContract]
    public class CBPaymentDetailList : BusinessListBase<CBPaymentDetailDTO>
    {
        
        /// <summary>
        /// Leaves the parent unset.
        /// </summary>
        protected CBPaymentDetailList() { }

       
        public CBPaymentDetailList(CBPaymentDTO parent)
        {
            SetParent(parent);
        }

    }
}
