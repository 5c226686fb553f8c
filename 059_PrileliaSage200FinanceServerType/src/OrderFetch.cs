/*
 * Defines four serializable order-fetch options; each carries EnumMember, so
 * DataContractSerializer can serialize it.
 */
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public enum OrderFetch
    {
        [EnumMember]
        All = 0,
        [EnumMember]
        Live = 1,
        [EnumMember]
        Completed = 2,
        [EnumMember]
        NotCompleted = 3
    }
}
