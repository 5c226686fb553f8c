using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// The label the company gives an analysis code property, e.g. AnalysisCode1 shown as Region.
    /// </summary>
    [DataContract]
    public class AnalysisCodeMappingDTO
    {
        [DataMember]
        public string FriendlyPropertyName { get; set; }

        [DataMember]
        public string AnalysisCodePropertyName { get; set; }
    }
}
