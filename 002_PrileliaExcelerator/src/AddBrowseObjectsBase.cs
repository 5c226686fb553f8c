/*
 * Supplies browse selectors for metadata properties. GetBrowseFunc reads the cache and passes a
 * list of its fields to the subclass's AddBrowseObjects so browse data can be attached. It then
 * picks a selector for one property. FindItem and ItemExists let subclasses find a field from a
 * property expression, and both use the same name match.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator
{
    public abstract class AddBrowseObjectsBase : IAddExcelBrowseMetaData
    {
        private readonly IReadonlyExcelMetaDataCache _excelMetaDataCache;

        public abstract void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList);

        protected AddBrowseObjectsBase(IExcelMetaDataCache excelMetaDataCache)
        {
            _excelMetaDataCache = excelMetaDataCache ?? throw new ArgumentNullException("excelMetaDataCache");
        }

        public Func<IBrowse> GetBrowseFunc(string fullPropertyName)
        {
            var exMetaData = _excelMetaDataCache.GetData();
            // AddBrowseObjects runs before selection on every call, so browse data set by the
            // subclass is in place when the entry is read.
            AddBrowseObjects(exMetaData.ToList());
            return SelectBrowseObject(exMetaData, fullPropertyName);
        }

        /// <summary>
        /// A non-null BrowseObjectFunc wins over BrowseObject. A BrowseObject is wrapped in a
        /// lambda that looks the entry up again each time it runs. Null means the name is unknown
        /// or neither value is set.
        /// </summary>
        protected virtual Func<IBrowse> SelectBrowseObject(ExcelMetaDataDTO exMetaData, string fullPropertyName)
        {
            if (exMetaData.Contains(fullPropertyName))
            {
                // See if its a function
                if (exMetaData[fullPropertyName].ExcelData.BrowseObjectFunc != null)
                {
                    return exMetaData[fullPropertyName].ExcelData.BrowseObjectFunc;
                }

                if (exMetaData[fullPropertyName].ExcelData.BrowseObject != null)
                {
                    return () => exMetaData[fullPropertyName].ExcelData.BrowseObject;
                }

                return null;
            }

            return null;
        }

        protected ExcelBasicMetaDataField FindItem<T>(System.Linq.Expressions.Expression<Func<T, object>> expression, List<ExcelMetaDataField> exMetaDataList)
        {
            var PropertyName = ExUtils.GetFullPropertyName(expression);

            // Null names count as empty on both sides, so a null property name matches a field
            // whose full name is null or empty. The first match is taken.
            var item = exMetaDataList.FirstOrDefault(x => (x.PropertyName.FullName() ?? "") == (PropertyName ?? ""));

            if (item == null)
            {
                throw new ExceleratorException("Error getting excel metadata for property:" + PropertyName);
            }

            return item.ExcelData;
        }

        /// <summary>
        /// Uses the same match as FindItem but returns false instead of throwing, so callers can
        /// test before calling FindItem.
        /// </summary>
        protected bool ItemExists<T>(System.Linq.Expressions.Expression<Func<T, object>> expression, List<ExcelMetaDataField> exMetaDataList)
        {
            var PropertyName = ExUtils.GetFullPropertyName(expression);
            return exMetaDataList.Any(x => (x.PropertyName.FullName() ?? "") == (PropertyName ?? ""));
        }
    }
}
