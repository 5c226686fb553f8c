using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using System;
using Autofac.Events;

namespace Prilelia.Excelerator.Core.MetaData
{
    /// <summary>
    /// Class to manage cache of Excel MetaData.
    /// </summary>
    public class ExcelMetaDataCache : IExcelMetaDataCache, IReadonlyExcelMetaDataCache, IHandleEvent<MetaDataStateChangeEvent>
    {
        private IExcelMetaDataLoader _excelMetaDataLoader;
        private ExcelMetaDataDTO _excelMetaDataDTO;


        /// <summary>
        /// Initializes a new instance of the <see cref="ExcelMetaDataCache"/> class.
        /// </summary>
        /// <param name="excelMetaDataLoader">The Excel MetaData loader.</param>
        /// <exception cref="System.ArgumentNullException">
        /// excelMetaDataLoader
        /// </exception>
        public ExcelMetaDataCache(IExcelMetaDataLoader excelMetaDataLoader)
        {
            // The loader is the only required dependency; the cached DTO starts null and is built
            // on first read.
            _excelMetaDataLoader = excelMetaDataLoader ?? throw new ArgumentNullException(nameof(excelMetaDataLoader));
        }
        /// <summary>
        /// Handles the event.
        /// </summary>
        /// <param name="event">The event.</param>
        public void Handle(MetaDataStateChangeEvent @event)
        {
            // Any metadata state change drops the cached DTO so the next GetData call reloads it
            // from the loader.
            ClearCache();
        }

         /// <summary>
        /// Gets the cached list of DTO attribute values.
        /// </summary>
        /// <returns>ExcelMetaDataDTO.</returns>
        public ExcelMetaDataDTO GetData()
        {
            // Lazy load: the loader runs only when nothing is cached, and again after ClearCache.
            if (_excelMetaDataDTO == null)
            {
                _excelMetaDataDTO = CreateMetaData();
            }
            return _excelMetaDataDTO;
        }

        /// <summary>
        /// recreates metadata.
        /// </summary>
        /// <returns>ExcelMetaDataDTO.</returns>
        protected virtual ExcelMetaDataDTO CreateMetaData()
        {
            // Overridable so a subclass can build metadata another way; the result is cached by
            // GetData.
            return _excelMetaDataLoader.LoadMetaData();
        }

        /// <summary>
        /// Clears the cache.
        /// </summary>
        public void ClearCache()
        {
            _excelMetaDataDTO = null;
        }  
    }
}
