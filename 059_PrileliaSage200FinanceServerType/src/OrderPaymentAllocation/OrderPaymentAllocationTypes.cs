using System.Runtime.Serialization;
using Prilelia.DTO.Base;

namespace Prilelia.Sage200.Finance.Server.Types.OrderPaymentAllocation
{
    /// <summary>
    /// Declaration order sets the values from 0 to 4, so inserting a member shifts every later one.
    /// </summary>
    [DataContract]
    public enum OrderStatus
    {
        [EnumMember]
        NotDespatched,
        [EnumMember]
        DespatchedAndInvoiceNotPrinted,
        [EnumMember]
        DespatchedAndInvoicePrinted,
        [EnumMember]
        InvoicePrintedAndNotPosted,
        [EnumMember]
        Posted,

        // The same states under the names that the order payment allocation server uses.
        PartlyDispatchedInComplete = NotDespatched,
        ReadyForInvoicing = DespatchedAndInvoiceNotPrinted,
        AwaitingProcessing = DespatchedAndInvoicePrinted,
        DispatchedInComplete = InvoicePrintedAndNotPosted,
        PartiallyInvoiced = Posted,
    }

    /// <summary>
    /// Not a data contract, so it is not marked for serialization.
    /// </summary>
    public enum EnumAllocationMethodToUse
    {
        PaymentNotAllocated,
        Order,
        Allocation,

        // The same methods under the names that the order payment allocation server uses.
        NoMethod = PaymentNotAllocated,
        OrderPayment = Order,
        AllocateToOverpayments = Order,
        Invoice = Allocation,
        AllocateToInvoice = Allocation,
    }
}
