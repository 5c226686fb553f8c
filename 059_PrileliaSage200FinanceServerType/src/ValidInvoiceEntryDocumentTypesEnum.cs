using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// Members are not marked EnumMember, unlike the other contract enums here.
    /// </summary>
    [DataContract()]
    public enum ValidInvoiceEntryDocumentTypesEnum
    {
        Invoice,
        CreditNote
    }
}
