/*
 * Serializable description of one named range: its target, format, alignment, formula, type and
 * two integer colour values.
 */
using System.Runtime.Serialization;

namespace Prilelia.Excelerator.Types.Ranges
{
    [DataContract]
    public class RangeDefinition
    {
        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public string ReferTo { get; set; }

        [DataMember]
        public string Format { get; set; }

        [DataMember]
        public string Alignment { get; set; }

        [DataMember]
        public string Formula1 { get; set; }

        [DataMember]
        public string Type { get; set; }

        [DataMember]
        public int RangeColour { get; set; }

        [DataMember]
        public int AlterColour { get; set; }
    }
}
