/*
 * Returns a factory rather than a browse, so the IBrowse for a full property name is created only
 * when the Func is invoked. AddBrowseObjects works on a list of metadata fields.
 */
using System;
using System.Collections.Generic;
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.Types.Interfaces
{
    public interface IAddExcelBrowseMetaData
    {
        Func<IBrowse> GetBrowseFunc(string fullPropertyName);
        void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList);
    }
}
