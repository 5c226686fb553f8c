using Autofac.Events;
using Prilelia.API.Types;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Configuration;
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator.Types.Events;
using log4net;
using Newtonsoft.Json;

namespace Prilelia.Excelerator.Core
{
    /// <summary>
    /// Base class for Excel Services
    /// </summary>
    // ReSharper disable once InconsistentNaming
    public abstract class ExceleratorServicesBase
    {
        protected readonly IOptionsConfigurationService OptionsConfigurationService;
        protected readonly ISpreadsheetIOAPI SpreadsheetIOAPI;
        protected readonly IEventPublisher EventPublisher;
        private readonly IBusinessAPI _businessAPI;
        protected readonly IReadonlyRangeGroupStatusCache RangeGroupStatusCache;
        protected readonly IReadonlyExcelMetaDataCache ExcelMetaDataCache;
        protected readonly RangeStatusValidator RangeStatusValidator;

        protected static readonly ILog log = LogManager.GetLogger("Logger");

        /// <summary>
        /// Initializes a new instance of the <see cref="ExceleratorServicesBase"/> class.
        /// </summary>
        /// <param name="servicesBaseParams">The services the base class depends on.</param>
        /// <exception cref="ArgumentNullException">any of the passed objects</exception>
        public ExceleratorServicesBase(IExceleratorServicesBaseParams servicesBaseParams)
        {
            // Every dependency is required, so a missing one fails construction instead of failing
            // on the first call that needs it.
            OptionsConfigurationService = servicesBaseParams.OptionsConfigurationService ??
                                          throw new ArgumentNullException(nameof(OptionsConfigurationService));

            EventPublisher = servicesBaseParams.EventPublisher ??
                             throw new ArgumentNullException(nameof(EventPublisher));

            SpreadsheetIOAPI = servicesBaseParams.SpreadsheetIOAPI ??
                               throw new ArgumentNullException(nameof(SpreadsheetIOAPI));

            _businessAPI = servicesBaseParams.BusinessAPI ??
                           throw new ArgumentNullException(nameof(servicesBaseParams.BusinessAPI));

            RangeGroupStatusCache = servicesBaseParams.RangeGroupStatusCache ??
                                    throw new ArgumentNullException(nameof(RangeGroupStatusCache));

            ExcelMetaDataCache = servicesBaseParams.ExcelMetaDataCache ??
                                 throw new ArgumentNullException(nameof(ExcelMetaDataCache));

            RangeStatusValidator = servicesBaseParams.RangeStatusValidator ??
                                   throw new ArgumentNullException(nameof(RangeStatusValidator));
        }

        /// <summary>
        /// Set for the length of Validate or Save and reset to None in their finally blocks, so
        /// overrides called while loading can see which operation is running.
        /// </summary>
        protected ProcessingMode Mode { get; private set; }

        /// <summary>
        /// Loads the business data from the sheet.
        /// </summary>
        public MainBusinessDTO LoadSheet()
        {
            // Does not change Mode, unlike Validate and Save.
            return InternalLoadSheet();
        }

        protected abstract MainBusinessDTO InternalLoadSheet();

        /// <summary>
        /// Shows the progress.
        /// </summary>
        /// <param name="message">The message.</param>
        protected void ShowProgress(string message)
        {
            EventPublisher.Publish(new ShowProgressEvent(message));
        }

        /// <summary>
        /// Hides the progress.
        /// </summary>
        protected void HideProgress()
        {
            // A progress event with no message is the signal to hide the indicator.
            EventPublisher.Publish(new ShowProgressEvent());
        }

        #region BeforeLoadMetaData event

        /// <summary>
        /// Handler for the <see cref="BeforeLoadingMetaData"/> event.
        /// </summary>
        /// <param name="excelBasicMetaData"></param>
        /// <param name="metadataDefinition"></param>
        public delegate void BeforeLoadingMetaDataEventHandler(
            ExcelBasicMetaData excelBasicMetaData,
            MetaDataDefinition metadataDefinition);

        /// <summary>
        /// This event is raised just before the APIs will upload the Exceleator Meta Data.
        /// Subscribers to this event can alter the Excel meta data representation of the spreadsheet.
        /// </summary>
        public event BeforeLoadingMetaDataEventHandler BeforeLoadingMetaData;

        /// <summary>
        /// Raises the <see cref="BeforeLoadingMetaData" /> event.
        /// </summary>
        /// <param name="excelBasicMetaData">The excel basic meta data.</param>
        /// <param name="metadataDefinition">The metadata definition.</param>
        protected virtual void OnBeforeLoadMetaData(
            ExcelBasicMetaData excelBasicMetaData,
            MetaDataDefinition metadataDefinition)
        {
            // Handlers may change both arguments in place. With no subscribers nothing happens.
            BeforeLoadingMetaData?.Invoke(excelBasicMetaData, metadataDefinition);
        }

        #endregion

        /// <summary>
        /// Actions to perform after Load Meta Data.
        /// </summary>
        protected virtual void OnAfterLoadMetadata()
        {
        }

        /// <summary>
        /// Service method for validating the Excelerator spreadsheet.
        /// </summary>
        /// <param name="populateStatus">Action to execute once the server data loaded.</param>
        /// <param name="excludeValidated">Determine if actual validated DTO will be present on the buildres</param>
        /// <returns>Tuple of issue list, local DTO and validated DTO</returns>
        public (List<ErrorMessageDTO> Issues, MainBusinessDTO DataLoaded, MainBusinessDTO Result) Validate(
            Action<MainBusinessDTO> populateStatus, Func<Type, object, bool> excludeValidated,
            Action<IMainBusinessObject> afterLoadDataActions, Action<IMainBusinessObject> afterValidateActions,
            string helpPage)
        {
            try
            {
                Mode = ProcessingMode.Validation;

                // Range layout problems stop validation before any sheet data is read, and the
                // caller gets only the issue list.
                var issues = RangeStatusValidator.ValidateRanges();

                if (issues.Count > 0)
                {
                    return (issues, null, null);
                }

                var processOnlyUnValidated = BaseExceleratorOptions.GetOnlyProcessUnvalidatedOption(OptionsConfigurationService);

                // A DTO is skipped only when the unvalidated-only option is on and
                // excludeValidated exists and returns true. Without a predicate nothing is
                // excluded.
                SpreadsheetIOAPI.ExcludeDTO = (_, o) => processOnlyUnValidated && excludeValidated != null && excludeValidated(_, o);

                var dataLoaded = InternalLoadSheet();

                // Serializing the whole DTO is costly, so it happens only when debug logging is
                // on.
                if (log.IsDebugEnabled)
                {
                    var dtoSerialized = JsonConvert.SerializeObject(dataLoaded);
                    log.Debug(
                        $"---Validate Data loaded---{Environment.NewLine}{dtoSerialized}{Environment.NewLine}---End Validate Data loaded---");
                }

                // An empty sheet is reported to the user as information rather than returned as an
                // issue, and all three tuple items are null.
                if (dataLoaded.IsEmpty())
                {
                    EventPublisher.Publish(new InformationEvent("No data on sheet to validate.", helpPage));

                    return (null, null, null);
                }

                // Runs on the local data before the server call.
                afterLoadDataActions?.Invoke(dataLoaded);

                if (dataLoaded != null)
                {
                    var validated =
                        _businessAPI.ValidateServer(dataLoaded);

                    afterValidateActions?.Invoke(validated);

                    populateStatus?.Invoke(validated);

                    // Totals are calculated last, after the caller's actions and status population
                    // have run on the validated DTO.
                    validated.CalculateTotals();

                    return (null, dataLoaded, validated);
                }
            }
            finally
            {
                // Mode is reset on every exit, including early returns and exceptions.
                Mode = ProcessingMode.None;
            }

            // Reached when the load returned no DTO.
            return (null, null, null);
        }

        /// <summary>
        /// Service method for saving the Excelerator spreadsheet.
        /// </summary>
        /// <param name="attemptSave">Func to execute to actually save the data. This func is usually passed from the implemantation of the ExceleratorService.</param>
        /// <param name="excludeSaved">Determine if actual saved DTO will be present on the buildres</param>
        /// <returns>Tuple of issue list, local DTO and saved DTO</returns>
        public (List<ErrorMessageDTO> Issues, MainBusinessDTO DataLoaded, MainBusinessDTO Result) Save(
            Func<MainBusinessDTO, MainBusinessDTO> attemptSave, Func<Type, object, bool> excludeSaved,
            Func<bool> confirmRun, Action<MainBusinessDTO> afterLoadDataActions,
            Action<MainBusinessDTO> afterSaveActions)
        {
            // attemptSave is the only required delegate. All other callbacks may be null.
            Ensure.IsNotNull("attemptSave func", attemptSave);

            // Created outside the try so the catch can stop it. Timing starts only after
            // confirmation.
            var stopWatch = new System.Diagnostics.Stopwatch();

            try
            {
                Mode = ProcessingMode.Save;

                var issues = RangeStatusValidator.ValidateRanges();

                if (issues.Count > 0)
                {
                    return (issues, null, null);
                }

                // A missing confirmRun counts as a refusal, so nothing is saved without an
                // explicit yes.
                var confirm = confirmRun?.Invoke() ?? false;

                if (!confirm)
                {
                    return (null, null, null);
                }

                // The finally block publishes the end event on every exit, including the returns
                // before this one.
                EventPublisher.Publish(new BulkSpreadsheetProcessingEvent(true));

                stopWatch.Start();

                var processOnlyUnValidated = BaseExceleratorOptions.GetOnlyProcessUnsavedOption(OptionsConfigurationService);

                // Unlike Validate, a null excludeSaved sets ExcludeDTO to null instead of to a
                // predicate that returns false.
                SpreadsheetIOAPI.ExcludeDTO = excludeSaved!=null? (_, o) => processOnlyUnValidated && excludeSaved(_, o) : (Func<Type,object,bool>)null;

                var dataLoaded = this.LoadSheet();

                if (log.IsDebugEnabled)
                {
                    var dtoSerialized = JsonConvert.SerializeObject(dataLoaded);
                    log.Debug(
                        $"---Save:Data loaded from sheet---{Environment.NewLine}{dtoSerialized}{Environment.NewLine}---End Data loaded---");
                }

                afterLoadDataActions?.Invoke(dataLoaded);


                // Derived classes can override DataFoundOnSheet to decide what counts as data. By
                // default any non-null DTO is saved.
                if (DataFoundOnSheet(dataLoaded))
                {
                    var result = attemptSave(dataLoaded);

                    // Stopped right after the save, so the time covers loading and saving but not
                    // logging or afterSaveActions.
                    stopWatch.Stop();

                    if (result != null)
                    {

                        if (log.IsDebugEnabled)
                        {
                            var resultSerialized = JsonConvert.SerializeObject(result);
                            log.Debug(
                                $"---Loaded data after save---{Environment.NewLine}{resultSerialized}{Environment.NewLine}---End Loaded data after save---");
                        }


                        // For example, a load and save that take 1.5 seconds record 1500.
                        result.TimeToProcess = stopWatch.ElapsedMilliseconds;

                        afterSaveActions?.Invoke(result);

                        return (null, dataLoaded, result);
                    }
                }

                // With no data or a null save result, the loaded DTO is still returned with a null
                // Result.
                return (null, dataLoaded, null);
            }
            catch (Exception)
            {
                // Stops timing and rethrows the exception unchanged. The finally block still runs.
                stopWatch.Stop();
                throw;
            }
            finally
            {
                Mode = ProcessingMode.None;
                EventPublisher.Publish(new BulkSpreadsheetProcessingEvent(false));
            }
        }

        /// <summary>
        /// Hook that decides whether the loaded DTO is passed to attemptSave.
        /// </summary>
        protected virtual bool DataFoundOnSheet(IMainBusinessObject sheetDTO)
        {
            return sheetDTO != null;
        }

        #region Meta data

        /// <summary>
        /// Customization for for adding extra metadata where needed
        /// </summary>
        /// <param name="apiMetadata"></param>
        protected virtual void AddExcelMetaData(MetaDataDefinition apiMetadata)
        {
        }

        #endregion

        // ReSharper disable once TypeParameterCanBeVariant
        public delegate ExceleratorServicesBase Factory(ISpreadsheetIOAPI spreadsheetIoapi, IOptionsConfigurationService optionsConfigurationService);

    }
}
