using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.OrderProcessing
{
    /// <summary>
    /// The default value 0 is DontValidate.
    /// </summary>
    [DataContract]
    public enum ValidateCustomerOrderNo
    {
        [EnumMember]
        DontValidate,
        [EnumMember]
        ValidateAndWarn,
        [EnumMember]
        ValidateAndStop
    }
}
