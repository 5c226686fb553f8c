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
        /// Values are set explicitly so each document type keeps the same number even if members
        /// are reordered.
        /// </summary>
        [DataMember]
        SalesOrder = 0,
        [DataMember]
        SalesInvoice = 1,
        [DataMember]
        PurchaseOrder = 2,
        [DataMember]
        PurchaseInvoice = 3,
        [DataMember]
        CustomerStatement = 4,
        [DataMember]
        SalesCreditNotes = 5
    }
}
