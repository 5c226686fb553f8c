using System.Runtime.Serialization;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// A button of a module's ribbon group, as its definition file lists it: the caption and the
    /// module method the button runs.
    /// </summary>
    [DataContract]
    public class ExMenuItem
    {
        [DataMember]
        public string Caption { get; set; }

        [DataMember]
        public string MethodName { get; set; }
    }
}
