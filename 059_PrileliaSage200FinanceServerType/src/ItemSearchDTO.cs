/*
 * Holds one search criterion as a category name and a value, each declared with a 40-character
 * DTOField length. It takes part in arrays through IArrayElement.
 */
using System.Runtime.Serialization;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types
{
    [DataContract]
    public class ItemSearchDTO : IArrayElement
    {
        private string _Category;
        private string _Value;
        [DataMember, DTOField("Category name", Length = 40)]
        public string Category
        {
            get
            {
                return _Category;
            }
            set
            {
                _Category = value;
            }
        }
        [DataMember, DTOField("Search category value", Length = 40)]
        public string Value
        {
            get
            {
                return _Value;
            }
            set
            {
                _Value = value;
            }
        }

        /// <summary>
        /// Not a DataMember, so the element's position is not serialized along with Category and
        /// Value.
        /// </summary>
        private int _ArrayOffset;
        public int ArrayOffset
        {
            get { return _ArrayOffset; }
            set { _ArrayOffset = value; }
        }
    }
}
