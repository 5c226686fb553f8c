/*
 * Defines a serializable document kind: invoice (0) or credit note (1).
 */
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public enum DocumentType
    {
        [EnumMember]
        Invoice = 0,
        [EnumMember]
        CreditNote = 1
    }
}
