/*
 * Describes one right-click menu entry as three strings: a caption, a tag and a method name. A
 * static factory builds the browse-records entry.
 */
using System;
 
namespace Prilelia.Excelerator.Menu
{
    public class RightClickContextMenuItem
    {
        /// <summary>
        /// All three arguments are checked before any is assigned, so a call with a null argument
        /// throws ArgumentNullException naming the first null one and sets nothing.
        /// </summary>
        public RightClickContextMenuItem(string caption, string tag, string methodName)
        {
            if (caption == null)
            {
                throw new ArgumentNullException("caption");
            }

            if (tag == null)
            {
                throw new ArgumentNullException("tag");
            }

            if (methodName == null)
            {
                throw new ArgumentNullException("methodName");
            }

            Caption = caption;
            Tag = tag;
            MethodName = methodName;
        }

        /// <summary>
        /// Leaves all three properties null. CreateBrowseRtClickItem relies on it together with an
        /// object initializer, which skips the null checks.
        /// </summary>
        public RightClickContextMenuItem()
        {
        }

        public string Caption { get; set; }

        public string Tag { get; set; }

        public string MethodName { get; set; }
        
        public static RightClickContextMenuItem CreateBrowseRtClickItem()
        {
            return new RightClickContextMenuItem()
            {
                Caption = "Brow&se Records",
                MethodName = "BrowseRanges",
                Tag = "BrowseRange"
            };
        }
    }
}
