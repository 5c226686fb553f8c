using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// One memo of a trader account: its text and the day it was last changed.
    /// </summary>
    [DataContract]
    public class Memo
    {
        [DataMember]
        [DTOField("Text", 1000)]
        public string Text { get; set; }

        [DataMember]
        [DTOField("Last Updated", SpecialProperties.IsReadOnly)]
        public DateTime? LastUpdated { get; set; }
    }
}
