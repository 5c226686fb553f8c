/*
 * Serializable set of range definitions for one module; the list starts empty, not null.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Prilelia.Excelerator.Types.Ranges
{
    [DataContract]
    public class RangeDefinitionsDetail
    {
        [DataMember]
        public List<RangeDefinition> RangeDefinitions { get; set; } = new List<RangeDefinition>();

        [DataMember]
        public string ModuleName { get; set; }
    }
}
