/*
 * Collection of CBReceiptDetailDTO lines whose public constructor accepts any CBCommonDTO as
 * parent and passes it to SetParent.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts
{
    [CollectionDataContract]
    public class CBReceiptDetailList : BusinessListBase<CBReceiptDetailDTO>
    {
        
        /// <summary>
        /// Leaves the parent unset.
        /// </summary>
        protected CBReceiptDetailList() { }

        
        public CBReceiptDetailList(CBCommonDTO parent)
        {
            SetParent(parent);
        }
        
    }
}
