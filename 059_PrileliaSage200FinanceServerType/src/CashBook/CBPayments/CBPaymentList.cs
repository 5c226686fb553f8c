/*
 * Collection of CBPaymentDTO items owned by a CBPaymentBaseDTO, which the public constructor
 * passes to SetParent.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types.CashBook.CBPayments
{
    [CollectionDataContract]
    public class CBPaymentList : BusinessListBase<CBPaymentDTO>
    {
        
        /// <summary>
        /// Leaves the parent unset.
        /// </summary>
        protected CBPaymentList() { }

       
        public CBPaymentList(CBPaymentBaseDTO parent)
        {
            SetParent(parent);
        }
       
    }
}
