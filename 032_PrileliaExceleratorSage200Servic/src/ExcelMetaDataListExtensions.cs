using System;
using System.Linq.Expressions;
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.Sage200.Services
{
    /// <summary>
    /// The short forms the metadata sources use to add and set up a field.
    /// </summary>
    public static class ExcelMetaDataListExtensions
    {
        /// <summary>
        /// Adds the field with the list's defaults; a field given no place sits in neither header
        /// nor detail, and displayName becomes its heading.
        /// </summary>
        public static ExcelBasicMetaDataField Add<T>(this ExcelBasicMetaDataList list, Expression<Func<T, object>> expression,
            HeadDetailInd headDetailInd = HeadDetailInd.None, string displayGroup = "", string displayName = null)
        {
            var field = list.Add(expression, headDetailInd, displayGroup ?? "");
            if (displayName != null)
            {
                field.RangeHeading = displayName;
            }
            return field;
        }

        public static ExcelBasicMetaDataField Configure(this ExcelBasicMetaDataField field, Action<ExcelBasicMetaDataField> configure)
        {
            configure(field);
            return field;
        }

        public static ExcelBasicMetaDataField IsHeader(this ExcelBasicMetaDataField field)
        {
            field.HeaderDetailIndicator = HeadDetailInd.Header;
            return field;
        }

        /// <summary>The field's text may hold line breaks.</summary>
        public static ExcelBasicMetaDataField SetAllowNewLineCharacters(this ExcelBasicMetaDataField field)
        {
            return field.SetAllowNewLineCharacters(true);
        }

        public static ExcelBasicMetaDataField BrowseColumn(this ExcelBasicMetaDataField field, string browseColumn)
        {
            return field.SetBrowseColumn(browseColumn);
        }
    }
}
