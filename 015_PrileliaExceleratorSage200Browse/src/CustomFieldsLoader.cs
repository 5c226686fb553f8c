using System;
using System.Linq;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Excelerator.Sage200.Browses
{
    /// <summary>
    /// Writes the values of a record's custom fields into their ranges, named
    /// "&lt;DTO type&gt;.&lt;field name&gt;" as the metadata sources add them. Fields whose range is
    /// not on the sheet are skipped.
    /// </summary>
    public class CustomFieldsLoader : ICustomFieldsLoader
    {
        private readonly ISpreadsheetIOAPI _spreadsheetIOAPI;
        private readonly IReadonlyRangeGroupStatusCache _rangeGroupStatusCache;

        public CustomFieldsLoader(ISpreadsheetIOAPI spreadsheetIOAPI, IReadonlyRangeGroupStatusCache rangeGroupStatusCache)
        {
            _spreadsheetIOAPI = spreadsheetIOAPI ?? throw new ArgumentNullException(nameof(spreadsheetIOAPI));
            _rangeGroupStatusCache = rangeGroupStatusCache ?? throw new ArgumentNullException(nameof(rangeGroupStatusCache));
        }

        public CustomFields CustomFields { get; set; }

        /// <summary>
        /// Writes the custom fields the record carries that belong to parentType (all of them when
        /// parentType is empty).
        /// </summary>
        public void Load(object dtoObject, int rowIndex, string parentType)
        {
            if (!(dtoObject is ExtendedBusinessDTO dto))
            {
                return;
            }
            var values = new CustomFields();
            values.AddRange(dto.CustomFieldList.Where(x => string.IsNullOrEmpty(parentType) || x.BusinessDTOName == parentType));
            PopulateCustomFields(values, rowIndex);
        }

        public void PopulateCustomFields(CustomFields customFieldsValue, int rowIndex)
        {
            var rangeStatus = _rangeGroupStatusCache.GetData();
            foreach (var field in customFieldsValue ?? new CustomFields())
            {
                var rangeName = field.BusinessDTOName + "." + field.Name;
                if (rangeStatus.PropertyExists(rangeName))
                {
                    _spreadsheetIOAPI.PutValue(rowIndex, rangeName, field.Value);
                }
            }
        }
    }
}
