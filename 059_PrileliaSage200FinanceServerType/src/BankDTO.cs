using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// Browse row of a cash book bank account; Id is the bank's reference.
    /// </summary>
    [DataContract]
    public class BankDTO
    {
        [DataMember]
        public string Id { get; set; }

        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public string Description { get; set; }

        [DataMember]
        public string SortCode { get; set; }

        [DataMember]
        public string AccountNumber { get; set; }

        [DataMember]
        public string AccountType { get; set; }

        [DataMember]
        public string Currency { get; set; }
    }
}
