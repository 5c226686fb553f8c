/*
 * Lists the finance document kinds as a data-contract enum, so values can cross a service boundary
 * with fixed explicit numbers.
 */
namespace Prilelia.Sage200.Finance.Server.Types
{
    using System.Runtime.Serialization;

    /// <summary>
    /// Available document types
    /// </summary>
    [DataContract]
    public enum DocumentTypeEnum
    {
        /// <summary>
        /// Every member carries EnumMember; a new member needs it too, or serializing that value
        /// fails.
        /// </summary>
        [EnumMember]
        SalesOrder = 0,
        [EnumMember]
        SalesInvoice = 1,
        [EnumMember]
        PurchaseOrder = 2,
        [EnumMember]
        PurchaseInvoice = 3,
        [EnumMember]
        CustomerStatement = 4,
        [EnumMember]
        SalesCreditNotes = 5
    }
}
