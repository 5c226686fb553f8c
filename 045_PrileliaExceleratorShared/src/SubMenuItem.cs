using System.Runtime.Serialization;

namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// An entry of a module's right-click menu: a caption, a tag that names it on the Excel menu,
    /// and the module method it runs.
    /// </summary>
    [DataContract]
    public class SubMenuItem
    {
        public SubMenuItem()
        {
        }

        public SubMenuItem(Menu.RightClickContextMenuItem item)
        {
            Caption = item.Caption;
            Tag = item.Tag;
            MethodName = item.MethodName;
        }

        [DataMember]
        public string Caption { get; set; }

        [DataMember]
        public string Tag { get; set; }

        [DataMember]
        public string MethodName { get; set; }
    }
}
