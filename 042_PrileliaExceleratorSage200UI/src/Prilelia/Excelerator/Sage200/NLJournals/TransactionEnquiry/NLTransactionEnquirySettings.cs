/*
 * Browse settings with an added ReverseSign flag, marked DataMember so it is stored with the other
 * settings.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Models;

namespace Prilelia.Excelerator.Sage200.NLJournals.TransactionEnquiry
{
    public class NLTransactionEnquirySettings : BrowseSettings
    {
        [DataMember]
        public Boolean ReverseSign { get; set; }
    }
}
