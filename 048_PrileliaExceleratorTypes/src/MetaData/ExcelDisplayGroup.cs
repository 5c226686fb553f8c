/*
 * Describes named display groups and a collection of them keyed by ID. A group points to its
 * parent only by the parent's ID string, and the list does not check that the parent exists.
 * Because the list is keyed by ID, adding two groups with the same ID throws.
 */
using System.Collections.ObjectModel;

namespace Prilelia.Excelerator.Types.MetaData
{
    public class ExcelDisplayGroup
    {
        public ExcelDisplayGroup()
        {

        }

        public ExcelDisplayGroup(string ID,string Description)
        {
            this.ID = ID;
            this.Description = Description;
        }

        /// <summary>
        /// Chains to the two-argument constructor, then records the parent ID.
        /// </summary>
        public ExcelDisplayGroup(string ID, string Description,string ParentGroup) : this(ID, Description)
        {
            this._parentGroup = ParentGroup;
        }

        /// <summary>
        /// Sets all four values directly instead of chaining to the other constructors.
        /// </summary>
        public ExcelDisplayGroup(string id, string description, string parentGroup, string tooltip)
        {
            this._parentGroup = parentGroup;
            this.ID = id;
            this.Description = description;
            this.Tooltip = tooltip;
        }

        public string ID {get;set;}
        string _parentGroup;
        public string ParentGroup {get { return _parentGroup; } set { _parentGroup = value; } }
        public string Description { get; set; }
        public  string Tooltip { get; set; }

    }

    /// <summary>
    /// Lookups by string use the group ID, which ExcelMetaDataDTO also derives for download groups
    /// by appending "Download".
    /// </summary>
    public class ExcelDisplayGroupList : KeyedCollection<string, ExcelDisplayGroup>
    {
        protected override string GetKeyForItem(ExcelDisplayGroup item)
        {
            return item.ID;
        }
    }
}
