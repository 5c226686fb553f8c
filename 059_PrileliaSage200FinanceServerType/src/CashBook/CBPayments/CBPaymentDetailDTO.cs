/*
 * Payment line that adds nothing to CBReceiptDetailDTO, so payment and receipt lines carry the
 * same fields.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;
using System.Runtime.Serialization;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;

namespace Prilelia.Sage200.Finance.Server.Types.CashBook.CBPayments
{
    [DataContract]
    public class CBPaymentDetailDTO : CBReceiptDetailDTO
    {}
}
