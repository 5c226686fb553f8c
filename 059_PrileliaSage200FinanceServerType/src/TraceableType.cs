using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// Members carry EnumMember, like the other contract enums here.
    /// </summary>
    [DataContract]
    public enum TraceableType
    {
        [EnumMember]
        Batch,
        [EnumMember]
        Serial,
        [EnumMember]
        None,

        // Serial under the name the stock code uses.
        SerialNo = Serial,
    }
}
