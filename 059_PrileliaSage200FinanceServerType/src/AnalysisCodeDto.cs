using System.Collections.Generic;
using System.Runtime.Serialization;
using Prilelia.DTO.Base;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// One analysis code of orders: the property it fills, whether free text is allowed and the
    /// values to pick from. A code with no mapping has no values.
    /// </summary>
    [DataContract]
    public class AnalysisCodeDto
    {
        public AnalysisCodeDto()
        {
            Values = new List<CodeAndNameDTO>();
        }

        [DataMember]
        public string AnalysisProperty { get; set; }

        [DataMember]
        public bool AllowFreeText { get; set; }

        [DataMember]
        public List<CodeAndNameDTO> Values { get; set; }
    }
}
