/*
 * Holds the Excel range metadata for DTO properties, keyed by PropertyName.FullName(), which is
 * "DTOType.Name". Each Add overload builds a field through ExcelBasicMetaDataField.Factory from a
 * property expression, applies the list-wide Default* values through SetDefaults, sets the
 * arguments it takes, then stores the field and returns it for fluent chaining. Defaults are
 * copied only when a field is added, so changing a Default* property later does not affect fields
 * already in the list. Item and Remove resolve an expression to the same key, so lookups must use
 * the same DTO type and property path as the Add.
 */
using Prilelia.API.Types.MetaData;
using System;
using System.Collections.ObjectModel;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Interfaces;


namespace Prilelia.Excelerator.Types.MetaData
{
    public class ExcelBasicMetaDataList : KeyedCollection<string, ExcelBasicMetaDataField>
    {
        protected override string GetKeyForItem(ExcelBasicMetaDataField item)
        {
            return item.PropertyName.FullName();
        }

        /// <summary>
        /// Sets the full set of display values plus a browse object. oldRangeName goes into
        /// OverrideRangeName here. RangeHeading is assigned even when the argument is null, which
        /// discards the heading that Factory derived from the property name.
        /// </summary>
        public ExcelBasicMetaDataField Add<T>(System.Linq.Expressions.Expression<Func<T, object>> expression, HeadDetailInd headerDetailInd,string displayGroup, string overrideRangeHeading, string overrideDescription, string oldRangeName, IBrowse browseObject)
        {
            ExcelBasicMetaDataField result =  ExcelBasicMetaDataField.Factory<T>(expression);
            SetDefaults(result);
            result.HeaderDetailIndicator = headerDetailInd;
            result.DisplayGroup = displayGroup;
            result.BrowseObject = browseObject;
            result.RangeHeading = overrideRangeHeading;
            result.Description = overrideDescription;
	    result.OverrideRangeName = oldRangeName;
            // KeyedCollection.Add throws ArgumentException if the same DTO property is added
            // twice.
            Add(result);
            return result;
        }

        /// <summary>
        /// Every Add calls this before applying its own arguments, so explicit arguments always win
        /// over the list defaults. AddMirrorDownload takes its value from DefaultAddDownloadOnly.
        /// </summary>
        private void SetDefaults(ExcelBasicMetaDataField result)
        {
            result.CanBeHeader = DefaultCanBeHeader;
            result.BlankRangeExists = DefaultBlankRangeExists;
            result.AddMirrorDownload = DefaultAddDownloadOnly;
            result.SpecialProperties = DefaultSpecialProperties;
        }

        /// <summary>
        /// This function's only differnce with "Add" is that blankRangeExists can be explicitely specified here
        /// </summary>
        public ExcelBasicMetaDataField Add<T>(System.Linq.Expressions.Expression<Func<T, object>> expression, HeadDetailInd headerDetailInd, string displayGroup, string overrideRangeHeading, bool blankRangeExists)
        {
            ExcelBasicMetaDataField result = ExcelBasicMetaDataField.Factory<T>(expression);
            SetDefaults(result);
            result.HeaderDetailIndicator = headerDetailInd;
            result.DisplayGroup = displayGroup;
            result.RangeHeading = overrideRangeHeading;
            result.DecimalPlaces = 2;
            // The explicit argument overwrites the DefaultBlankRangeExists value that SetDefaults
            // applied a few lines earlier.
            result.BlankRangeExists= blankRangeExists;
            Add(result);
            return result;
        }

        /// <summary>
        /// The constructor fields default to CanBeHeader true, BlankRangeExists false,
        /// AddMirrorDownload true and SpecialProperties IsControlRange until they are changed on
        /// the list.
        /// </summary>
        public bool DefaultCanBeHeader { get; set; } = true;

        public bool DefaultBlankRangeExists { get; set; }

        public bool DefaultAddDownloadOnly { get; set; } = true;

        public bool DefaultIgnoreBlankValues { get; set; }

        public ExcelSpecialProperties DefaultSpecialProperties { get; set; } = ExcelSpecialProperties.IsControlRange;

        /// <summary>
        /// Same as the browse-object overload, except that it stores a BrowseColumn name instead of
        /// an IBrowse instance. oldRangeName again goes into OverrideRangeName.
        /// </summary>
        public ExcelBasicMetaDataField Add<T>(System.Linq.Expressions.Expression<Func<T, object>> expression, HeadDetailInd headerDetailInd, string displayGroup, string overrideRangeHeading, string overrideDescription,string oldRangeName, string browseColumn)
        {
            ExcelBasicMetaDataField result =  ExcelBasicMetaDataField.Factory<T>(expression);
            SetDefaults(result);
            result.HeaderDetailIndicator = headerDetailInd;
            result.DisplayGroup = displayGroup;
            result.BrowseColumn = browseColumn;
            result.RangeHeading = overrideRangeHeading;
            result.Description = overrideDescription;
            result.OverrideRangeName = oldRangeName;
            Add(result);
            return result;
        }

        /// <summary>
        /// The shortest overload keeps the heading that Factory derived from the property name, so
        /// "UnitPrice" gets the heading "Unit Price".
        /// </summary>
        public ExcelBasicMetaDataField Add<T>(System.Linq.Expressions.Expression<Func<T, object>> expression,  HeadDetailInd headerDetailInd, string displayGroup)
        {
            var mdf = ExcelBasicMetaDataField.Factory<T>(expression);
            SetDefaults(mdf);
            mdf.HeaderDetailIndicator = headerDetailInd;
            mdf.DisplayGroup = displayGroup;
            mdf.DecimalPlaces = 2;
            Add(mdf);
            return mdf;
        }
        public ExcelBasicMetaDataField Add<T>(System.Linq.Expressions.Expression<Func<T, object>> expression, HeadDetailInd headerDetailInd, string displayGroup, string overrideRangeHeading)
        {
            ExcelBasicMetaDataField result =  ExcelBasicMetaDataField.Factory<T>(expression);
            SetDefaults(result);

            result.HeaderDetailIndicator = headerDetailInd;
            result.DisplayGroup = displayGroup;
            result.RangeHeading = overrideRangeHeading;
            result.DecimalPlaces = 2;
            Add(result);
            return result;
        }



        /// <summary>
        /// A blank heading falls back to the description. For example, ("", "Net value") gives
        /// RangeHeading "Net value", and if both are blank the heading becomes the description's
        /// blank value.
        /// </summary>
        public ExcelBasicMetaDataField Add<T>(System.Linq.Expressions.Expression<Func<T, object>> expression, HeadDetailInd headerDetailInd, string displayGroup, string overrideRangeHeading, string overrideDescription)
        {
            ExcelBasicMetaDataField result =  ExcelBasicMetaDataField.Factory<T>(expression);
            SetDefaults(result);
            result.HeaderDetailIndicator = headerDetailInd;
            result.DisplayGroup = displayGroup;
            result.Description = overrideDescription;
            if (string.IsNullOrWhiteSpace(overrideRangeHeading) )
            {
                result.RangeHeading = result.Description;
            }
            else
            {
                result.RangeHeading = overrideRangeHeading;
            }

            Add(result);
            return result;
        }

        /// <summary>
        /// Unlike the overloads that also take a browse object or column, this one stores
        /// oldRangeName in PreviousVersionRangeName and leaves OverrideRangeName unset.
        /// </summary>
        public ExcelBasicMetaDataField Add<T>(System.Linq.Expressions.Expression<Func<T, object>> expression, HeadDetailInd headerDetailInd ,string displayGroup, string overrideRangeHeading, string overrideDescription, string oldRangeName)
        {
            ExcelBasicMetaDataField result =  ExcelBasicMetaDataField.Factory<T>(expression);
            SetDefaults(result);
            result.HeaderDetailIndicator = headerDetailInd;
            result.DisplayGroup = displayGroup;
            result.RangeHeading = overrideRangeHeading;
            result.Description = overrideDescription;
            result.PreviousVersionRangeName = oldRangeName;
            Add(result);
            return result;
        }



        /// <summary>
        /// Any lookup failure, including a missing key, is rethrown as an ExceleratorException that
        /// names the property, and the original message is appended.
        /// </summary>
        public ExcelBasicMetaDataField Item<T>(System.Linq.Expressions.Expression<Func<T, object>> expression)
        {
            ExcelBasicMetaDataField result = null;

            string propertyName = ExUtils.GetFullPropertyName(expression);
            try
            {
                result = this[propertyName];
            }
            catch (Exception ex)
            {
                throw new ExceleratorException(
                        $"Error getting excel metadata for property:{propertyName} {ex.Message}");
            }

            return result;
        }

        /// <summary>
        /// The bool returned by KeyedCollection.Remove is discarded, so removing a property that is
        /// not in the list does nothing.
        /// </summary>
        public void Remove<T>(System.Linq.Expressions.Expression<Func<T, object>> expression)
        {
            string fullName = ExUtils.GetFullPropertyName(expression);
            Remove(fullName);
        }
    }
}
