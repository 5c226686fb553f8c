/*
 * Carries the options that Utility.GetEnumData uses to build enum items: a cache key type, label
 * fragments to strip, whether to label items by description, and the enum to list. EnumItemDTO is
 * the per-value result that GetEnumData produces.
 */
using Prilelia.DTO.Base;
using System.Collections.Generic;

namespace Prilelia.Sage200.Finance.Server
{
    public class EnumFilterArg
    {
        public EnumFilterArg(System.Type source)
        : this(source, null)
        {
        }

        public EnumFilterArg(System.Type source, IEnumerable<string> itemsToReplace)
        : this(source, itemsToReplace, false)
        {
        }

        public EnumFilterArg(System.Type source, IEnumerable<string> itemsToReplace, System.Type enumType)
        : this(source, itemsToReplace, false, enumType)
        {
        }

        /// <summary>
        /// Passes enumType as both Source and EnumType, so the cache key is the enum itself.
        /// </summary>
        public EnumFilterArg(IEnumerable<string> itemsToReplace, bool useDescription, System.Type enumType)
            : this(enumType, itemsToReplace, useDescription, enumType)
        {
        }

        /// <summary>
        /// EnumType stays null with this overload.
        /// </summary>
        public EnumFilterArg(System.Type source, IEnumerable<string> itemsToReplace, bool useDescription)
        {
            Source = source;
            ItemsToReplace = itemsToReplace;
            UseDescription = useDescription;
        }

        public EnumFilterArg(System.Type source, IEnumerable<string> itemsToReplace, bool useDescription, System.Type enumType)
        {
            Source = source;
            ItemsToReplace = itemsToReplace;
            UseDescription = useDescription;
            EnumType = enumType;
        }

        public EnumFilterArg() { }

        /// <summary>
        /// GetEnumData uses Source only as the cache key; the values it lists come from EnumType.
        /// </summary>
        public System.Type Source { get; set; }

        public IEnumerable<string> ItemsToReplace { get; set; }

        public bool UseDescription { get; set; }

        public System.Type EnumType { get; set; }
    }

    public class EnumItemDTO
    {
        public int EnumValue { get; set; }
        public string EnumName { get; set; }
        public string Description { get; set; }
        /// <summary>
        /// Code holds the label after fragments are stripped, and Name holds the description.
        /// </summary>
        public CodeAndNameDTO CodeAndNameDTO { get; set; }
    }
}
