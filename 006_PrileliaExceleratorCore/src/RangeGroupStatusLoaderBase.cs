/*
 * GetRangesStatus hands the building of the status to the subclass's InternalGetRangesStatus, then
 * attaches the given metadata to the result before returning it. The constructor throws
 * ArgumentNullException for null spreadsheet IO or range names, so subclasses can use both fields
 * without checks.
 */
using System;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.Ranges;

namespace Prilelia.Excelerator.Core
{

    public abstract class RangeGroupStatusLoaderBase: IRangeGroupStatusLoader
    {
        protected readonly ISpreadsheetIO SpreadsheetIO;
        protected readonly IRangeNames RangeNames;

        protected RangeGroupStatusLoaderBase(ISpreadsheetIO spreadsheetIo, IRangeNames rangeNames)
        {
            SpreadsheetIO = spreadsheetIo ?? throw new ArgumentNullException(nameof(spreadsheetIo));
            RangeNames = rangeNames ?? throw new ArgumentNullException(nameof(rangeNames));
        }

        public RangeGroupStatusDTO GetRangesStatus(Types.MetaData.ExcelMetaDataDTO excelMetaDataDto)
        {
            var rangeGroupStatusDto = InternalGetRangesStatus(excelMetaDataDto);

            // Done here so every subclass's result carries the metadata it was built from.
            rangeGroupStatusDto.SetExcelMetaData(excelMetaDataDto);

            return rangeGroupStatusDto;
        }

        protected abstract RangeGroupStatusDTO InternalGetRangesStatus(Types.MetaData.ExcelMetaDataDTO excelMetaDataDto);

    }

}
