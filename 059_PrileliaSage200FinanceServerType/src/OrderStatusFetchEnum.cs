/*
 * Selects which orders a fetch returns by completion state, with fixed data-contract values 0 to
 * 3.
 */
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public enum OrderStatusFetchEnum
    {
        [EnumMember]
        All = 0,
        [EnumMember]
        Live = 1,
        [EnumMember]
        Completed = 2,
        [EnumMember]
        NotCompleted = 3,
    }
}
