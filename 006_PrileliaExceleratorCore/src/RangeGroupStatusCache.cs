/*
 * Lazily builds the spreadsheet's range group status from the metadata cache and keeps it. GetData
 * reads the current metadata. On the first call, or after a reset, it asks the loader for fresh
 * status; otherwise it reuses the stored status and reattaches the latest metadata. Spreadsheet
 * state or metadata change events drop the stored status, so the next GetData reloads it.
 */
using System;
using Autofac.Events;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.Ranges;

namespace Prilelia.Excelerator.Core
{
    public class RangeGroupStatusCache : IRangeGroupStatusCache, IReadonlyRangeGroupStatusCache, IHandleEvent<SpreadsheetStateChangedEvent>, IHandleEvent<MetaDataStateChangeEvent>
    {
        private readonly IRangeGroupStatusLoader _rangeGroupStatusLoader;
        private readonly IExcelMetaDataCache _excelMetaDataCache;

        private RangeGroupStatusDTO _rangeGroupStatusDTO;

        public RangeGroupStatusCache(
            IRangeGroupStatusLoader rangeGroupStatusLoader, IExcelMetaDataCache excelMetaDataCache)
        {
            _rangeGroupStatusLoader = rangeGroupStatusLoader;
            _excelMetaDataCache = excelMetaDataCache;
        }

        /// <summary>
        /// Matches the EventHandler signature so it can be attached to an event; the sender and
        /// arguments are ignored.
        /// </summary>
        public void ResetRangeStatus(object sender, EventArgs e) => ResetRangeStatus();

        public void ResetRangeStatus()
        {
            _rangeGroupStatusDTO = null;
        }

        public RangeGroupStatusDTO GetData()
        {

            // The cast calls GetData through the read-only interface.
            var data = ((IReadonlyExcelMetaDataCache)_excelMetaDataCache).GetData();

            if (_rangeGroupStatusDTO != null)
            {
                _rangeGroupStatusDTO.SetExcelMetaData(data);
                return _rangeGroupStatusDTO;
            }

            _rangeGroupStatusDTO =
                _rangeGroupStatusLoader.GetRangesStatus(data);

            _rangeGroupStatusDTO.SetExcelMetaData(data);

            return _rangeGroupStatusDTO;
        }

        /// <summary>
        /// Clears only the metadata cache. The stored status stays, and the next GetData reuses it
        /// with whatever metadata is then returned.
        /// </summary>
        public void ResetMetaData()
        {
            _excelMetaDataCache.ClearCache();
        }

        public void Handle(SpreadsheetStateChangedEvent @event)
        {
            _rangeGroupStatusDTO = null;
        }

        public void Handle(MetaDataStateChangeEvent @event)
        {
            _rangeGroupStatusDTO = null;
        }
    }
}
