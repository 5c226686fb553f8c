using System.Runtime.Serialization;
using System.Collections.Generic;


namespace Prilelia.Excelerator.Shared
{
    /// <summary>
    /// Context menu definition for the menu on the client.  If the list of sub menu items if null, a get will be executed for the 
    /// excelerator assembly to retrieve the menu items.
    /// </summary>
    [DataContract]
    public class ContextMenu
    {
        /// <summary>
        /// Left null when the field is missing from the serialized data, so the menu is shown by
        /// default.
        /// </summary>
        [DataMember(Name = "ShowContextMenu")]
        private bool? _showContextMenu;

        /// <summary>
        /// Identifies if the context menu is to be shown, default is true
        /// </summary>
        /// <value>Value for showing</value>
        public bool ShowContextMenu
        {
            get 
            { 
                return _showContextMenu == null || _showContextMenu.Value; 
            }
        }


        [DataMember]
        public string ComponentName { get; set; }

 		/// <summary>
 		/// Data contract deserialization skips constructors, so this field stays null until the
 		/// getter first runs.
 		/// </summary>
 		[DataMember(Name = "SubMenuItems")]
        private List<SubMenuItem> _subMenuItems;
        /// <summary>
        /// Primary constructor
        /// </summary>
        public ContextMenu()
        {
          

        
           
        }


        public List<SubMenuItem> SubMenuItems
        {
            get
            {
                // Created on first read so callers never get null. Reading this property therefore
                // always leaves a non-null list in place.
                if (_subMenuItems == null)
                {
                    _subMenuItems = new List<SubMenuItem>();
                }
                return _subMenuItems;
            }
        }
    }
}
