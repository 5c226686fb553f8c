/*
 * Declares the data-contract document types of a ledger invoice. Each member has a fixed integer
 * value and a Description label for display, so the serialized numbers do not depend on member
 * order.
 */
using System.Runtime.Serialization;
using System.ComponentModel;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public enum InvoiceDocumentTypeEnum
    {
        [EnumMember]
        [Description("Deleted")]
        DeletedRecord = 0,
        [EnumMember]
        [Description("Purchase Payment / Sales Receipt")]
        PurchasePaymentSalesReceipt = 1,
        [EnumMember]
        [Description("Purchase Receipt / Sales Payment")]
        PurchaseReceiptSalesPayment = 2,
        [EnumMember]
        [Description("Unknown")]
        NOTUSED = 3,
        /// <summary>
        /// Invoice is 4, not 0: values 0 to 3 cover deleted records, payments and receipts, so code
        /// testing for invoices must compare against the member and not assume a default.
        /// </summary>
        [EnumMember]
        [Description("Invoice")]
        Invoice = 4,
        [EnumMember]
        [Description("CreditNote")]
        CreditNote = 5,
        [EnumMember]
        [Description("Opening Bal. Invoice")]
        OpeningBalanceInvoice = 6,
        [EnumMember]
        [Description("Opening Bal. Credit Note")]
        OpeningBalanceCreditNote = 7
    }

}
