/*
 * Abstract common base of CBPaymentBaseDTO and CBReceiptBaseDTO that adds nothing to
 * ExtendedMainBusinessDTO.
 */
using Prilelia.Sage200.Server.Types;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;

namespace Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts 
{
    public abstract class CBCommonDTOBase : ExtendedMainBusinessDTO
    {
        protected CBCommonDTOBase() : base() { ;}
    }
}
