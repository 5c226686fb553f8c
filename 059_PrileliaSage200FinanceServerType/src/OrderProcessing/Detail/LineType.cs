using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail
{
    /// <summary>
    /// Members carry DataMember rather than EnumMember.
    /// </summary>
    [DataContract]
    public enum LineType
    {
        [DataMember]
        Standard,
        [DataMember]
        AdditionalCharges,
        [DataMember]
        FreeText,
        [DataMember]
        Comment

    }
}
