using System.Runtime.Serialization;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// A module's place in the user's order; Description is the module's caption.
    /// </summary>
    [DataContract]
    public class ModuleOrderDTO
    {
        [DataMember]
        public string Description { get; set; }

        [DataMember]
        public int Order { get; set; }
    }
}
