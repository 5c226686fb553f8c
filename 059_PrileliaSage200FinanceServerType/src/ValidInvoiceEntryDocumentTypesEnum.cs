using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// Members are marked EnumMember, like the other contract enums here.
    /// </summary>
    [DataContract()]
    public enum ValidInvoiceEntryDocumentTypesEnum
    {
        [EnumMember]
        Invoice,
        [EnumMember]
        CreditNote
    }
}
