/*
 * Looks up the Excel metadata for a DTO property chosen by a lambda, by comparing its full
 * property name with each field in a metadata list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using Prilelia.API.Types.MetaData;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.Types.Metadata
{
    public static class MetaDataExtensions
    {
        public static ExcelBasicMetaDataField FindItem<T>(List<ExcelMetaDataField> excelBasicMetaDataList, Expression<Func<T, object>> expression)
        {
            var key = ExUtils.GetFullPropertyName(expression);

            // Null names on both sides count as empty strings, so a null key matches a field whose
            // full name is null or empty.
            var check = excelBasicMetaDataList.FirstOrDefault(x => (x.PropertyName.FullName() ?? "") == (key ?? ""));

            if (check == null)
            {
                throw new ExceleratorException("Error getting excel metadata for property:" + key);

            }
            return check.ExcelData;
        }
    }
}
