using System;
using System.Collections.Generic;
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.Types.Interfaces
{
    /// <summary>
    /// Gets a List of DTOs to load onto the spreadsheet when browsing
    /// </summary>
    public class BrowseDataResult
    {
        public readonly List<object> DataRows;

        public BrowseDataResult(List<object> dataRows)
        {
            // The list is kept by reference and only the field is read-only, so callers can still
            // add or remove rows.
            DataRows = dataRows ?? throw new ArgumentNullException("dataRows");
        }
    }

    /// <summary>
    /// Read only evaluation of property
    /// </summary>
    public class PropertyMetadata
    {
        public string PropertyName { get; set; }
        public int Length { get; set; }
        public string Description { get; set; }
    }
}
