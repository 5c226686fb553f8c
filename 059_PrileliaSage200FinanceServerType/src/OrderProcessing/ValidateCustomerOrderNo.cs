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
        ValidateAndStop,

        // The same settings under the names that the order code uses.
        No = DontValidate,
        ValidateCustomerOrderNoWarn = ValidateAndWarn,
        ValidateCustomerOrderNoError = ValidateAndStop
    }
}
