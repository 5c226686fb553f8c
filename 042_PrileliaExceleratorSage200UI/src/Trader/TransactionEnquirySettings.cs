/*
 * Browse settings with two extra flags, each marked DataMember so it is serialised with the rest.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Models;

namespace Prilelia.Excelerator.Sage200.UI.Trader
{
    public class TransactionEnquirySettings : BrowseSettings
    {
        [DataMember]
        public bool LimitNLTransactions { get; set; }
        [DataMember]
        public bool ReverseSignForCreditNotes { get; set; }
    }
}
