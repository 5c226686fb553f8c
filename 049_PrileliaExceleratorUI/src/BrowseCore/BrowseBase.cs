/*
 * Holds the spreadsheet access, range-group status cache and event publisher a browse works with.
 * It also holds per-browse state such as the current range, entered value, index and row offset,
 * which callers set before DisplayBrowse. The parameterless constructor leaves the three
 * dependencies null. In that case the null-conditional publish calls do nothing, but ExcelMetaData
 * throws NullReferenceException.
 */
using System;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Autofac.Events;
namespace Prilelia.Excelerator.UI.BrowseCore
{
    public abstract class BrowseBase : IBrowse
    {
        protected BrowseBase()
        {
        }

        /// <summary>
        /// All three dependencies are required; a null argument throws ArgumentNullException naming
        /// that parameter.
        /// </summary>
        protected BrowseBase(ISpreadsheetIOAPI spreadsheetIOAPI, IReadonlyRangeGroupStatusCache rangeGroupStatusCache, IEventPublisher eventPublisher)
        {
            this.SpreadsheetIOAPI = spreadsheetIOAPI ?? throw new ArgumentNullException(nameof(spreadsheetIOAPI));
            this.RangeGroupStatusCache = rangeGroupStatusCache ?? throw new ArgumentNullException(nameof(rangeGroupStatusCache));
            this.EventPublisher = eventPublisher ?? throw new ArgumentNullException(nameof(eventPublisher));
        }

        protected ISpreadsheetIOAPI SpreadsheetIOAPI;
        protected IReadonlyRangeGroupStatusCache RangeGroupStatusCache;
        protected IEventPublisher EventPublisher;
        public int Index { get; set; }
        public abstract bool DisplayBrowse();

        /// <summary>
        /// Reads the metadata from the cache's current data on every call, so it reflects changes
        /// made since construction.
        /// </summary>
        protected Types.MetaData.ExcelMetaDataDTO ExcelMetaData()
        {
            return this.RangeGroupStatusCache.GetData().ExcelMetaData;
        }
        public bool UseMultiSelection { get; set; }
        public ExcelMetaDataField CurrentRange { get; set; }
        public string EnteredValue { get; set; }
        public bool DontFilterIfOneFound { get; set; }
        public bool IsFastEntry { get; set; }
        public int OffsetInBrowseRange { get; set; }

        protected virtual void PublishMessage(string message)
        {
            this.EventPublisher?.Publish(new ShowProgressEvent(message));
        }
        /// <summary>
        /// Publishes a ShowProgressEvent with no message, the counterpart to PublishMessage.
        /// </summary>
        protected virtual void HidePublishMessage()
        {
            this.EventPublisher?.Publish(new ShowProgressEvent());
        }
    }
}
