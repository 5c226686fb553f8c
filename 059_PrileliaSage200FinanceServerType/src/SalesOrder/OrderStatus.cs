/*
 * Lists sales order states in processing order, from not despatched to posted. The values 0 to 4
 * match the base members of the order payment allocation OrderStatus.
 */
using Prilelia.DTO.Base;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesOrder
{
    [DataContract()]
    public enum OrderStatus
    {
        [EnumMember()]
        NotDespatched,
        [EnumMember()]
        DespatchedAndInvoiceNotPrinted,
        [EnumMember()]
        DespatchedAndInvoicePrinted,
        [EnumMember()]
        InvoicePrintedAndNotPosted,
        [EnumMember()]
        Posted
    }
}
