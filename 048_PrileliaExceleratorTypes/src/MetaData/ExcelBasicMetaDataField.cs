using System;
using System.Collections.Generic;
using System.Reflection;
using System.Text.RegularExpressions;
using Prilelia.API.Types;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Types.MetaData
{
    public class PropertyName
    {
        public PropertyName()
        {
        }

        public PropertyName(string fullName)
        {
            // The text before the last dot is the DTO type and the rest is the name, e.g.
            // "Ns.Order.Amount" gives DTOType "Ns.Order" and Name "Amount". With no dot,
            // LastIndexOf returns -1 and Substring(0, -1) throws ArgumentOutOfRangeException.
            int lastDotPos = fullName.LastIndexOf(".");
            DTOType = fullName.Substring(0, lastDotPos);
            Name = fullName.Substring(lastDotPos + 1);
        }

        public PropertyName(string dtoType, string name)
        {
            DTOType = dtoType;
            Name = name;
        }


        /// <summary>
        /// Inverse of the splitting constructor; also used as the collection key, so changing
        /// DTOType or Name after adding changes the lookup key.
        /// </summary>
        public string FullName()
        {
            return DTOType + "." + Name;
        }

        public string DTOType { get; set; }
        public string Name { get; set; }
    }

    /// <summary>
    /// <para>Contains the mapped properties corresponding to the input DTO property or logical range name </para> 
    /// In special cases, like down load only properties, this dictionary contains a set of properties that should go into Excel when this DTO property is loaded
    /// The key of the dictionary is the range name, so when loading excels, the value of this key will be looked in a string to have the mapped property of the input DTO
    /// In case of downloadonly range, the value is a list of property values, because for a back up range name, the properties can be distributed 
    /// in multiple ranges.
    /// </summary>
    public class ExcelBasicMetaDataField
    {
        public delegate void Browse(ExcelMetaDataField excelRangeDetail);
        public ExcelBasicMetaDataField()
        {
            ShowInDesigner = true;
        }
        public static ExcelBasicMetaDataField Factory<T>(System.Linq.Expressions.Expression<Func<T, object>> expression)
        {
            return new ExcelBasicMetaDataField(ExUtils.GetFullPropertyName(expression));
        }
        public ExcelBasicMetaDataField(string propertyName)
        {
            PropertyName = new PropertyName(propertyName);
            // Builds a heading by putting a space after a lowercase letter followed by an
            // uppercase letter or digit, and between an acronym and a following word, e.g.
            // "OrderAmount2" gives "Order Amount 2" and "VATRate" gives "VAT Rate".
            RangeHeading = Regex.Replace(PropertyName.Name, "([a-z](?=[A-Z0-9])|[A-Z](?=[A-Z][a-z]))", "$1 ");
            DecimalPlaces = 2;
            ShowInDesigner = true;
        }

        /// <summary>
        /// <para>This constructor can only be used for setting olRangeName and overrideRangeName</para>
        /// In simple word, this constructor is used to support excel backward compatibilty
        /// <para>In principle the all the property rages in the class are declared via this constructor.</para>
        /// NOTICE: HERE overrideRangeName IS VALID ONLY FOR BACK UP WORK. I.E. THE RANGE NAM WON'T CHANGED. THIS PROPERTY IS JUST TO COMPORT THE ISSUE. WHEN A BACKUP
        /// WORK ARE BEING READ, AND THE RANGE NAME IS NOT HEADLINE AND OVERRIDERANGENAME IS NOT WHITESPACE, THEN THAT BORKER COULD BE READ
        /// </summary>
        /// <param name="propertyName"></param>
        /// <param name="overrideRangeName"></param>
        /// <param name="overrideRangeHeading"></param>
        public ExcelBasicMetaDataField(string propertyName, string overrideRangeName,HeadDetailInd headerDetailInd,  string overrideRangeHeading, string displayGroup,string previousVersionRangeName)
        {
            PropertyName = new PropertyName(propertyName);
            RangeHeading = overrideRangeHeading;
            OverrideRangeName = overrideRangeName;
            PreviousVersionRangeName = previousVersionRangeName;
            HeaderDetailIndicator = headerDetailInd;
            DisplayGroup = displayGroup;
            DecimalPlaces = 2;
            ShowInDesigner = true;
        }

        public ExcelBasicMetaDataField(string propertyName,HeadDetailInd headerDetailInd, string rangeHeading, string displayGroup)
            : this(propertyName,headerDetailInd,rangeHeading, displayGroup, string.Empty)
        { }

        /// <summary>
        /// Passes propertyName as both the override range name and the previous version range name,
        /// so both match the property's own name unless they are changed later.
        /// </summary>
        public ExcelBasicMetaDataField(string propertyName, HeadDetailInd headerDetailInd, string rangeHeading,string displayGroup, string browseColumn):this(propertyName,propertyName,headerDetailInd,rangeHeading,displayGroup,propertyName)
        {
            BrowseColumn = browseColumn;
        }


        /// <summary>
        /// Goes through the browse-column overload with an empty column, then sets the special
        /// properties.
        /// </summary>
        public ExcelBasicMetaDataField(string propertyName, HeadDetailInd headerDetailInd, string rangeHeading, string displayGroup,ExcelSpecialProperties specialProperties) : this(
            propertyName, headerDetailInd, rangeHeading, displayGroup)
        {
            SpecialProperties = specialProperties;
        }

        public PropertyName PropertyName { get; set; }

        private Dictionary<string, List<PropertyInfo>> _mappedProperties;
        public Dictionary<string, List<PropertyInfo>> MappedProperties
        {
            get { return _mappedProperties; }
            set { _mappedProperties = value; }
        }

        public string OverrideRangeName { get; set; }
        public string PreviousVersionRangeName { get; set; }

        public HeadDetailInd HeaderDetailIndicator { get; set; }
        bool canBeHeader = false;
        [Obsolete("This needn't to be used, as all ranges can be header. So this seems useless")]
        public bool CanBeHeader
        {
            // Always returns true whatever was set; the stored value is never read.
            get
            {
                return true;
            }
            set
            {
                canBeHeader = value;
            }
        }

        public string RangeHeading { get; set; }
        public bool BlankRangeExists { get; set; }
        public bool ShowInDesigner { get; set; }

        public ExcelSpecialProperties SpecialProperties { get; set; }

        System.Collections.Generic.List<RangeTags> tags;

        public ExcelBasicMetaDataField SetTags(params RangeTags[] tags)
        {
            // Goes through the Tags getter so the list is created on first use.
            Tags.AddRange(tags);
            return this;
        }

        public bool AddMirrorDownload { get; set; } = true;

        public string BrowseColumn { get; set; }= "";
        public string DisplayGroup { get; set; } = "";

        /// <summary>
        /// The decimal place to be used for excel property files
        /// </summary>
        public int DecimalPlaces { get; set; }
        public bool IsMandatory { get; set; }

        public string Description { get; set; }

        public int Length { get; set; }

        public IBrowse BrowseObject { get; set; }

        public Func<IBrowse> BrowseObjectFunc { get; set; }

        public bool IsPercentageProperty { get; set; }

        /// <summary>
        /// The new line character is converted to _20 _0D so the unless this property is true the string is cut off a new linke
        /// </summary>
        public bool AllowNewLineCharacters { get; set; }

        public string Tooltip { get; set; }

        public bool CarryForwardBlanks { get; set; }

        public ExcelBasicMetaDataField SetSpecialProperties(ExcelSpecialProperties excelSpecialProperties)
        {
            SpecialProperties = excelSpecialProperties;
            return this;
        }

        public ExcelBasicMetaDataField SetAllowNewLineCharacters(bool allowNewLineCharacters)
        {
            AllowNewLineCharacters = allowNewLineCharacters;
            return this;
        }

        public  ExcelBasicMetaDataField SetBrowseColumn(string browseColumn)
        {
            BrowseColumn = browseColumn;
            return this;
        }


        public void CopyFrom(ExcelBasicMetaDataField source)
        {
            IsPercentageProperty = source.IsPercentageProperty;
            DecimalPlaces = source.DecimalPlaces;
            BrowseColumn = source.BrowseColumn;
            CanBeHeader = source.CanBeHeader;
            DisplayGroup = source.DisplayGroup;
            HeaderDetailIndicator = source.HeaderDetailIndicator;
            // PropertyName is copied into a new instance so renaming the copy, as the download
            // field does, leaves the source unchanged.
            PropertyName = new PropertyName(source.PropertyName.DTOType, source.PropertyName.Name);
            OverrideRangeName = source.OverrideRangeName;
            PreviousVersionRangeName = source.PreviousVersionRangeName;
            SpecialProperties = source.SpecialProperties;
            RangeHeading = source.RangeHeading;
            Description = source.Description;
            BlankRangeExists = source.BlankRangeExists;
            IsMandatory = source.IsMandatory;
            Length = source.Length;
            BrowseObject = source.BrowseObject;
            BrowseObjectFunc = source.BrowseObjectFunc;
            AddMirrorDownload = source.AddMirrorDownload;
            AllowNewLineCharacters = source.AllowNewLineCharacters;
            Tooltip = source.Tooltip;
            ShowInDesigner = source.ShowInDesigner;
            CarryForwardBlanks = source.CarryForwardBlanks;
            // Tags is shared by reference, not copied, so adding a tag to one field also changes
            // the other.
            Tags = source.Tags;
        }

        public virtual string DebugString
        {
            get
            {
                return "";
            }
        }

        /// <summary>
        /// Created lazily, so callers never receive null from the getter unless null was assigned
        /// through the setter.
        /// </summary>
        public List<RangeTags> Tags
        {
            get
            {
                if (tags == null)
                {
                    tags = new List<RangeTags>();
                }
                return tags;
            }
            set
            {
                tags = value;}
        }
    }
}
