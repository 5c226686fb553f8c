using Autofac.Events;
using Prilelia.API.Types;
using Prilelia.API.Types.MetaData;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Prilelia.DTO.Base;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    /// <summary>
    /// Base class for implementing functionality to support retrieval of data and configuration settings for a Browse
    /// Designed to run Azure functions, but functionality can be overriden to extract data from non-Prilelia sources
    /// First DTO in the applicaton was the BrowseGetDataArgs to support the data retrieval routine
    /// </summary>
    /// <typeparam name="TSettings">Browse settings DTO</typeparam>
    public abstract class BrowseServiceBase<TSettings> : IBrowseService
    where TSettings : BrowseSettings, new()
    {
        /// <summary>
        /// publishes events to the event aggregator within the application
        /// typically used to tell injected events to begin loading data so that all the data from all the calls to the backend can be
        /// loaded in a similtiable way
        /// </summary>
        protected IEventPublisher EventPublisher;

        /// <summary>
        /// Used to hold information about the selected organization
        /// </summary>
        protected readonly IProductState ProductState;
        /// <summary>
        /// Only this dependency is checked in the constructor. A null CacheManager means data is
        /// fetched on every call.
        /// </summary>
        protected readonly IBrowseSettingsService BrowseSettingsService;

        /// <summary>
        /// Used to reduce calls to the data service and maintain a higher level of responsiveness for repeated browse calls
        /// </summary>
        protected readonly ICacheManager CacheManager;

        private IEnumerable<BrowseMetadata> _availableFields;
        #region Abstract
        /// <summary>
        /// Meta data call to define all available fields for a browse column views
        /// </summary>
        protected abstract Task<List<BrowseMetadata>> InternalGetAvailableFields(BrowseServiceArgs serviceArgs);
        /// <summary>
        /// Specify the delegate to handle the acquisition of data for the browse, using the provide arguments from Attribute/Cell range values wirtten to browse range references
        /// </summary>
        protected abstract Func<BrowseGetDataArgs, Task<List<Object>>> GetSourceData { get; }

        #endregion

        #region Properties


        protected string FileNamePostFix { get; private set; } = ".json";

        #endregion

        #region Constructors
        /// <summary>
        /// Constructor is called by BrowseContainer for all the dependencies, default implementation is to specify a settings file name
        /// as the name of the implementing browse class, + ".json" unless covered specifically from this behaviour
        /// </summary>
        /// <param name="newBrowseParams">Holds the settings service, event publisher, product state and cache manager used by the browse</param>
        protected BrowseServiceBase(INewBrowseParams newBrowseParams)
        {
            BrowseSettingsService = newBrowseParams.BrowseSettingsService??throw new ArgumentNullException(nameof(BrowseSettingsService));
            EventPublisher = newBrowseParams.EventPublisher;
            ProductState = newBrowseParams.ProductState;
            CacheManager = newBrowseParams.CacheManager;
        }

        #endregion

        #region Properties
        /// <summary>
        /// Default implementation is to specify a settings file name
        /// as the name of the implementing browse class, + ".json" unless covered specifically from this behaviour
        /// virtual to allow for specific settings override from implmementing class
        /// </summary>
        protected virtual string SettingsFileName => GetType().Name + FileNamePostFix;

        /// <summary>
        /// Virtual to allow for override from implmentining classes if a specific field is required on the browse
        /// </summary>
        protected virtual List<string> MandatoryFields => new List<string>();

        /// <summary>
        /// A function that takes in all the fields of the classes and returns a dictionary of names and orders setting the defaults
        /// </summary>
        protected Func<IEnumerable<BrowseMetadata>, IDictionary<string, int>> SetDefaultFieldsFunc { get; set; }

        /// <summary>
        /// Derived from the settings file name. For example, "MyBrowse.json" gives
        /// "MyBrowse.jsonCache", so browses sharing a settings file name share the cache.
        /// </summary>
        private string CacheName => SettingsFileName + "Cache";
        #endregion

        #region Browse Core Implmentation

        /// <summary>
        /// Gets Json settins info by calling prilelia.API/Browse
        /// Some rules could be added in here at a later date to 
        /// check version of retrieved settings
        /// </summary>
        public virtual async Task<BrowseSettings> GetSettings(BrowseServiceArgs serviceArgs)
        {
            var settings = await BrowseSettingsService.GetSettingsAsync<TSettings>(SettingsFileName, serviceArgs);


            // A null settings object is returned unchanged. Defaults apply when no visible fields
            // were saved or any mandatory field is missing.
            if (settings != null && (settings.VisibleFields == null || settings.VisibleFields.Count == 0 || MandatoryFields.Any(s => !settings.VisibleFields.ContainsKey(s))))
            {
                // Replaces the saved column choice entirely rather than merging the mandatory
                // fields into it.
                settings.VisibleFields = await GetDefaultVisibleFields(serviceArgs);
            }

            return settings;
        }

        /// <summary>
        /// Save settings fucntion is defined in the top level interface on which this class is based
        /// </summary>
        public virtual void SaveSettings(BrowseSaveSettingsArgs serviceArgs)
        {
            // The save task is not awaited, so this returns before the save finishes.
            BrowseSettingsService.SaveSettingsAsync<TSettings>(SettingsFileName, (TSettings)serviceArgs.BrowseSettings, serviceArgs);
        }

        /// <summary>
        /// Each Browse class can have a default implementation that is used when the browse runs with no saved settings
        /// This virtual function will highlight the mandatory fields that have been declared
        /// the remaining fields will be sorted alphabetically. 
        /// An override of this implementation may be used to change those defaults
        /// </summary>
        protected virtual IDictionary<string, int> SetDefaultFields(IEnumerable<BrowseMetadata> fields)
        {
            // Mandatory fields are numbered from 1, and the remaining fields continue the
            // numbering in the order given. For example, A (mandatory), B, C gives A=1, B=2, C=3.
            var dict = AddMandatoryFieldsToVisible(fields);

            // count of how many fields are unmandatory
            var count = dict.Count + 1;
            for (var i = 0; i <= fields.Count() - 1; i++)
            {
                //Add the fields that aren't mandatory
                if (!dict.ContainsKey(fields.ElementAt(i).Name))
                {
                    dict.Add(fields.ElementAt(i).Name, count);
                    count++;
                }
            }

            return dict;
        }

        /// <summary>
        /// Numbered from 1 in the order of allFields. A duplicate mandatory name throws
        /// ArgumentException.
        /// </summary>
        public static IDictionary<string, int> AddMandatoryFieldsToVisible(IEnumerable<BrowseMetadata> allFields)
        {
            var visibleFields = new Dictionary<string, int>();

            int visibleCount = 1;
            
            //---------------------Add Mandatory Fields to dictionary--------------------
            foreach (var metadata in allFields.Where(metadata => metadata.IsMandatory))
            {
                visibleFields.Add(metadata.Name, visibleCount);
                visibleCount++;
            }
            return visibleFields;
        }

        /// <summary>
        /// Mandatory fields come first, then visFields by their saved position, renumbered without
        /// gaps. For example, mandatory A with {C:5, B:2} gives A=1, B=2, C=3.
        /// </summary>
        protected IDictionary<string, int> SetDefaultFieldsToList(IEnumerable<BrowseMetadata> allFields, Dictionary<string, int> visFields)
        {
            var dict = AddMandatoryFieldsToVisible(allFields);
            var count = dict.Count + 1;
          foreach (var x in visFields.OrderBy(x => x.Value))
          {
              if (!dict.ContainsKey(x.Key)) 
              {
                  dict.Add(x.Key, count);
                  count++;
              }
          }

          return dict;

        }

        public async Task<IDictionary<string, int>> GetDefaultVisibleFields(BrowseServiceArgs serviceArgs)
        {
            var allfields = await GetAvailableFields(serviceArgs).ConfigureAwait(false);
            // SetDefaultFieldsFunc must be assigned before defaults are needed. Otherwise this
            // throws.
            return SetDefaultFieldsFunc(allfields);
        }


        /// <summary>
        /// Get the available fields from from the declared meta data func that returns meta data similar to Attribute based mapping
        /// Bespoke rules on each field name can be depolyed and set. For example, if the name and data provided require a currency value, 
        /// formatting could be provivded here
        /// requires override to specify an actual implemented function handling the callout to this data
        /// </summary>
        public virtual async Task<IEnumerable<BrowseMetadata>> GetAvailableFields(BrowseServiceArgs serviceArgs)
        {
            // Cached for the lifetime of the instance after the first success, so serviceArgs on
            // later calls are ignored. A call that throws caches nothing.
            if (_availableFields != null)
            {
                return _availableFields;
            }
            var metadataFields = await InternalGetAvailableFields(serviceArgs).ConfigureAwait(false);

            if (!metadataFields.Any())
            {
                throw new ExceleratorException("No available fields found");
            }

            // Mandatory flags must be set before ordering. SetFieldOrder gives mandatory fields
            // positions 1..n, and OrderBy is stable, so ties keep the input order.
            SetMandatoryFields(metadataFields);

            SetFieldOrder(metadataFields);
            // OrderBy is deferred. The cached query re-sorts the same metadata objects each time
            // it is enumerated.
            var ret = metadataFields.OrderBy(x => x.DisplayOrder);
            _availableFields = ret;
            return ret;
        }

        /// <summary>
        /// Defaults MandatoryFields to the beginning of the browse.
        /// If available metadata is filled with display order, the original order 
        /// will be retained
        /// </summary>
        protected virtual void SetFieldOrder(IEnumerable<BrowseMetadata> browseMetadatas)
        {
            Ensure.IsNotNull(nameof(browseMetadatas), browseMetadatas, message: "Browse metadata is null");
            Ensure.IsValid(nameof(browseMetadatas), browseMetadatas.Any(), "No browse metadata");
            var counter = 1;
            foreach (var mandatoryField in MandatoryFields)
            {
                // A null name matches an empty one. A mandatory field absent from the metadata
                // fails here.
                var mandatory = browseMetadatas
                    .FirstOrDefault(x => (x.Name ?? "") == (mandatoryField ?? ""));
                Ensure.IsNotNull("MandatoryFields.Member", mandatory, message: "Mandatory field not found in metadata");
                
                mandatory.DisplayOrder = counter;
                counter++;
            }
        }

        private void SetMandatoryFields(IEnumerable<BrowseMetadata> fields)
        {
            foreach (var field in fields)
            {
                if (MandatoryFields.Contains(field.Name))
                {
                    field.IsMandatory = true;
                }
            }
        }

        /// <summary>
        /// Run the code to retrieve the data defined in the source data function
        /// </summary>
        public async  Task<GetDataResult> GetData(BrowseGetDataArgs getDataArgs)
        {
            //Publish event so that Preload Companies etc. can be run
            EventPublisher?.Publish(new PreloadCompanyEvent());
            try
            {

                // Field metadata is resolved before any data is fetched, so an unknown visible
                // field throws first.
                if (GetSourceData == null) throw new NullReferenceException("GetDataSource is null in BrowseServiceBase");
                var result = new GetDataResult()
                {
                    FieldMetaData = await ConvertFieldBrowseDataToMeta(getDataArgs).ConfigureAwait(false)
                };
                // The cache key does not include getDataArgs. Later calls return the first cached
                // list until ForceRefresh is set.
                result.BrowseData = CacheManager is null ?
                await GetSourceData(getDataArgs) :
                (List<object>)await CacheManager.GetCacheItemWithRefreshOptionAsync(CacheLevel.CompanyLevel, CacheName, "BrowseData", async key => await GetSourceData(getDataArgs), getDataArgs.ForceRefresh );

                return result;
            }
            finally
            {
                // The completion event is published even when retrieval throws, so it always pairs
                // with the start event.
                EventPublisher?.Publish(new PreloadCompanyEvent(true));
            }
        }
        Task<List<object>> IBrowseService.GetSelectedData(BrowseGetDataArgs getDataArgs) =>
            GetSelectedData(getDataArgs);

        /// <summary>
        /// Creates a tasks that calls the specified GetSelectedData to run in the background
        /// Override required to actually implement this function
        /// </summary>
        protected virtual Func<BrowseGetDataArgs, Task<List<Object>>> GetSelectedDataFunc { get; private set; } 

        /// <summary>
        /// The task is returned without being awaited, so the finally block publishes the end event
        /// before the work completes.
        /// </summary>
        protected Task<List<Object>> GetSelectedData(BrowseGetDataArgs getDataArgs)
        {
            EventPublisher.Publish(new PreloadCompanyEvent());
            try
            {

                if (GetSelectedDataFunc == null) throw new NullReferenceException("GetSelectedDataFunc is null in BrowseServiceBase");
                return GetSelectedDataFunc(getDataArgs);
            }
            finally
            {
                EventPublisher.Publish(new PreloadCompanyEvent(true));
            }
        }
        /// <summary>
        /// Instantiates a new instance of the subclassed type of BrowseSettings to retain the settings between calls to the browse
        /// </summary>
        public BrowseSettings CreateSettingsInstance()
        {
            return new TSettings();
        }

        /// <summary>
        /// Converts data into meta data for the browse rows with the visible field specification
        /// </summary>
        /// <param name="getDataArgs">Holds the current visible fields configuration</param>
        protected async Task<List<BrowseMetadata>> ConvertFieldBrowseDataToMeta(BrowseGetDataArgs getDataArgs)
        {
            var result = new List<BrowseMetadata>();
            var availableFields = await GetAvailableFields(getDataArgs).ConfigureAwait(false);
            foreach (var theseField in getDataArgs.GetTheseFields)
            {
                // A null name matches an empty one, and the first match is used.
                var matchingFields = availableFields.Where(x => (x.Name ?? "") == (theseField ?? ""));
                if (matchingFields.Count() == 0) throw new Exception($"Field {theseField} in list of visible fields but is not on list of available fields");
                result.Add(matchingFields.ElementAtOrDefault(0));
            }
            return result;
        }

        #region Static Utility Functions

        protected List<BrowseMetadata> InternalGetAvailableFieldsDTO<T>()
        {
            return SharedGetAvailableFieldsDTO<T>();

        }

        /// <summary>
        /// DataType is PropertyType prefixed with "System.", for example Decimal gives
        /// System.Decimal. Scale 2 and auto width are fixed defaults.
        /// </summary>
        protected static List<BrowseMetadata> SharedGetAvailableFieldsDTO<T>()
        {
            return new AttributeBasedMetadataBuilder()
                .GetDTOInformation(typeof(T))
                .Select(metaData => new BrowseMetadata
                {
                    Name = metaData.Name,
                    DataType = "System." + metaData.PropertyType,
                    FriendlyName = metaData.Description,
                    BoundProperty = metaData.Name,
                    Scale = 2,
                    ColumnWidthType = DataGridUnitType.Auto

                })
                .ToList();
        }
        #endregion

        #endregion
    }
}
