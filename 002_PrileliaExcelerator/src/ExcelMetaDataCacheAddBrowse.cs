/*
 * Wraps another metadata cache so that each GetData call lets the browse-metadata service attach
 * browse objects to the fields before the same data is returned. Clearing is passed straight to
 * the wrapped cache.
 */
using System;
using System.Linq;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator
{
    public class ExcelMetaDataCacheAddBrowse : IExcelMetaDataCache, IReadonlyExcelMetaDataCache
    {
        private readonly IExcelMetaDataCache _inner;
        private readonly IAddExcelBrowseMetaData _addExcelBrowseMetaData;

        public ExcelMetaDataCacheAddBrowse(IExcelMetaDataCache inner, IAddExcelBrowseMetaData addExcelBrowseMetaData)
        {
            _inner = inner ?? throw new ArgumentNullException("inner");
            _addExcelBrowseMetaData = addExcelBrowseMetaData ?? throw new ArgumentNullException("addExcelBrowseMetaData");
        }

        public ExcelMetaDataDTO GetData()
        {
            var items = _inner.GetData();
            
            // Runs on every read, not once per cache fill, so the browse service sees the fields
            // again after each GetData.
            _addExcelBrowseMetaData.AddBrowseObjects(items.ToList());

            return items;
        }

        public void ClearCache()
        {
            _inner.ClearCache();
        }
    }
}
