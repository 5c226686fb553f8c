/*
 * Provides fluent setters for ExcelBasicMetaDataField. Each one assigns a single property on the
 * instance and returns that same instance, so calls can be chained onto the field returned by an
 * Add or Factory call. The calls run in order, so a later call in the chain overwrites an earlier
 * call that touched the same property.
 */
namespace Prilelia.Excelerator.Types.MetaData
{
    public static class ExcelBasicMetaDataFieldsExtensions
    {
        /// <summary>
        /// No range check is done here. The value is stored as given, replacing the 2 that the
        /// constructors and several Add overloads set.
        /// </summary>
        public static ExcelBasicMetaDataField DecimalPlaces(this ExcelBasicMetaDataField excelBasicMetaDataField,
                                                               int decplaces )
        {
            excelBasicMetaDataField.DecimalPlaces = decplaces;
            return excelBasicMetaDataField;
        }

        /// <summary>
        /// Clears AddMirrorDownload. That flag starts as true on a new field and is also preset
        /// from the list's DefaultAddDownloadOnly.
        /// </summary>
        public static ExcelBasicMetaDataField DontAddToMirrorDownload(this ExcelBasicMetaDataField excelBasicMetaDataField)
        {
            excelBasicMetaDataField.AddMirrorDownload = false;
            return excelBasicMetaDataField;
        }

        /// <summary>
        /// Stores the text as given, and null is accepted.
        /// </summary>
        public static ExcelBasicMetaDataField Tooltip(this ExcelBasicMetaDataField excelBasicMetaDataField,
                                                         string toolTip)
        {
            excelBasicMetaDataField.Tooltip = toolTip;
            return excelBasicMetaDataField;
        }

        /// <summary>
        /// Shorthand for BlankRangeExists(true). The overload below can also reset the flag to
        /// false after a list default has set it.
        /// </summary>
        public static ExcelBasicMetaDataField BlankRangeExists(this ExcelBasicMetaDataField excelBasicMetaDataField)
        {
            excelBasicMetaDataField.BlankRangeExists = true;
            return excelBasicMetaDataField;
        }

        public static ExcelBasicMetaDataField BlankRangeExists(this ExcelBasicMetaDataField excelBasicMetaDataField,bool blkRangeExists)
        {
            excelBasicMetaDataField.BlankRangeExists = blkRangeExists;
            return excelBasicMetaDataField;
        }

        /// <summary>
        /// Assigns SpecialProperties outright rather than combining with its current value.
        /// Chaining IsDownloadOnly and IsControlRange therefore leaves only the value from the last
        /// call.
        /// </summary>
        public static ExcelBasicMetaDataField IsDownloadOnly(this ExcelBasicMetaDataField excelBasicMetaDataField)
        {
            excelBasicMetaDataField.SpecialProperties = ExcelSpecialProperties.IsDownloadOnly;
            return excelBasicMetaDataField;
        }

        /// <summary>
        /// Also replaces SpecialProperties. This sets the same value that ExcelBasicMetaDataList
        /// uses for DefaultSpecialProperties.
        /// </summary>
        public static ExcelBasicMetaDataField IsControlRange(this ExcelBasicMetaDataField excelBasicMetaDataField)
        {
            excelBasicMetaDataField.SpecialProperties = ExcelSpecialProperties.IsControlRange;

            return excelBasicMetaDataField;
        }


        public static ExcelBasicMetaDataField CanBeHeader(this ExcelBasicMetaDataField excelBasicMetaDataField)
        {
            excelBasicMetaDataField.CanBeHeader = true;
            return excelBasicMetaDataField; 
        }

        public static ExcelBasicMetaDataField CanBeHeader(this ExcelBasicMetaDataField excelBasicMetaDataField, bool canBeHeader)
        {
            excelBasicMetaDataField.CanBeHeader = canBeHeader;
            return excelBasicMetaDataField;
        }

        /// <summary>
        /// The overload with a bool parameter lets a chain turn the mandatory flag back off.
        /// </summary>
        public static ExcelBasicMetaDataField IsMandatory(this ExcelBasicMetaDataField excelBasicMetaDataField, bool isMandatory)
        {
            excelBasicMetaDataField.IsMandatory = isMandatory;
            return excelBasicMetaDataField;
        }

        public static ExcelBasicMetaDataField IsMandatory(this ExcelBasicMetaDataField excelBasicMetaDataField)
        {
            excelBasicMetaDataField.IsMandatory = true;
            return excelBasicMetaDataField;
        }

        /// <summary>
        /// Replaces the heading that the property-name constructor derives by spacing the name, for
        /// example turning "TotalAmount" into "Total Amount".
        /// </summary>
        public static ExcelBasicMetaDataField RangeHeading(this ExcelBasicMetaDataField excelBasicMetaDataField, string heading)
        {
            excelBasicMetaDataField.RangeHeading = heading;
            return excelBasicMetaDataField;
        }

        /// <summary>
        /// Sets Description, not RangeHeading.
        /// </summary>
        public static ExcelBasicMetaDataField Description(this ExcelBasicMetaDataField excelBasicMetaDataField, string description)
        {
            // Only Description changes here. The heading-fallback rule in
            // ExcelBasicMetaDataList.Add runs only inside that Add, so it is not applied again.
            excelBasicMetaDataField.Description = description;
            return excelBasicMetaDataField;
        }
    }
}
