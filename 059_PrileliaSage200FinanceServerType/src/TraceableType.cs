using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// Members carry DataMember rather than EnumMember, unlike the other contract enums here.
    /// </summary>
    [DataContract]
    public enum TraceableType
    {
        [DataMember]
        Batch,
        [DataMember]
        Serial,
        [DataMember]
        None,

        // Serial under the name the stock code uses.
        SerialNo = Serial,
    }
}
