using Autofac.Events;
using Prilelia.Excelerator.Core.MetaData;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using System;

namespace Prilelia.Excelerator.Core
{
    /// <summary>
    /// The factory class for creating a <see cref="SpreadsheetIOAPI"/> object
    /// which encapsulates interaction with a  spreadsheet.
    /// </summary>
    /// <typeparam name="TSpIO">The type responsible 
    /// for reading and writing to an arbitrary 
    /// spreadsheet.</typeparam>
    public class SpreadsheetIOAPIFactory<TSpIO> : ISpreadsheetIOAPIFactory
        where TSpIO : ISpreadsheetIO, new()
    {
        private IEventPublisher _eventPublisher;
        private IOptionsConfigurationService _optionsConfigurationService;
        private ISpreadsheetIOConfigurationProvider _spreadsheetIOConfigurationProvider;
        private IRangeNames _rangeNames;

        /// <summary>
        /// Initializes a new instance of the <see cref="SpreadsheetIOAPIFactory{TSpIO}" /> 
        /// class.
        /// </summary>
        /// <param name="eventPublisher">The event publisher.</param>
        /// <param name="optionsConfigurationService">The options configuration service.</param>
        /// <param name="spreadsheetIoConfigurationProvider">The spreadsheet io configuration provider.</param>
        /// <param name="rangeNames">The range names.</param>
        /// <exception cref="ArgumentNullException">
        /// eventPublisher
        /// or
        /// optionsConfigurationService
        /// or
        /// spreadsheetIoConfigurationProvider
        /// or
        /// rangeNames
        /// </exception>
        public SpreadsheetIOAPIFactory(IEventPublisher eventPublisher,
            IOptionsConfigurationService optionsConfigurationService,
            ISpreadsheetIOConfigurationProvider spreadsheetIoConfigurationProvider, IRangeNames rangeNames)
        {

            _eventPublisher = eventPublisher ?? throw new ArgumentNullException(nameof(eventPublisher));
            _optionsConfigurationService = optionsConfigurationService ?? throw new ArgumentNullException(nameof(optionsConfigurationService));
            _spreadsheetIOConfigurationProvider = spreadsheetIoConfigurationProvider ?? throw new ArgumentNullException(nameof(spreadsheetIoConfigurationProvider));
            _rangeNames = rangeNames ?? throw new ArgumentNullException(nameof(rangeNames));
        }
        /// <summary>
        /// Creates a <see cref="SpreadsheetIOAPI"/> object.
        /// </summary>
        public SpreadsheetIOAPI Create<TMDS, TExMDS>()
            where TMDS : API.Types.Interfaces.IMetaDataSource, new()
            where TExMDS : IExcelMetaDataSource, new()
        {
            // A new spreadsheet IO is created per call, so each API built here reads and writes
            // through its own instance.
            var spreadsheetIO = new TSpIO();

            // The metadata cache and its loader are built fresh for each call with new TMDS and
            // TExMDS sources, so separate APIs never share cached metadata.
            var excelMetaDataCache = new ExcelMetaDataCache(
                new ExcelMetaDataLoader(new TMDS(), new TExMDS(), _eventPublisher, _optionsConfigurationService));

            // The range group status cache depends on the metadata cache just built, so this must
            // come after it.
            var rangeGroupStatusCache = new RangeGroupStatusCache(
                new RangeGroupStatusLoader(spreadsheetIO, _rangeNames), excelMetaDataCache); 

            // The last constructor argument is passed as null.
            var api = new SpreadsheetIOAPI(
                spreadsheetIO,
                rangeGroupStatusCache,
                _spreadsheetIOConfigurationProvider,
                null);

            return api;
        }
    }
}
