using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;

namespace Prilelia.Excelerator.Sage200.CBReceipts
{
    /// <summary>
    /// Receipt entry screen: the shared cash book base with receipt header and detail types.
    /// </summary>
    public class CBReceiptsExcelerator : CBExceleratorBase<CBReceiptDTO, CBReceiptDetailDTO>
    {
        public CBReceiptsExcelerator(IS200ExceleratorBaseServiceAggregate serviceAggregate) : base(serviceAggregate)
        {
        }
    }
}
