using Prilelia.API.Types.MetaData;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.Types.Events
{
    /// <summary>
    /// Occurs just before all MetaData is loaded
    /// including metadata from API server and
    /// metadata from Excel
    /// </summary>
    public class BeforeLoadMetaDataEvent : ClientPluginEventBase
    {
        /// <summary>
        /// The metadata properties are left null here and are expected to be set by whoever raises
        /// the event.
        /// </summary>
        public BeforeLoadMetaDataEvent(ModuleTypeEnum moduleTypeEnum)
            : base(moduleTypeEnum)
        {
        }

        public ExcelBasicMetaData ExcelBasicMetaData { get; set; }
        public MetaDataDefinition MetadataDefinition { get; set; }
    }


    #region Browse

    /// <summary>
    /// Sent before data retrieved allows data filter to be set up
    /// </summary>
    public class BeforeSelectedDataRetrievedEvent : IBrowseEvent
    {
        /// <summary>
        /// Neither browse event checks its argument for null, unlike BeforeFetchEvent.
        /// </summary>
        readonly Plugin.DownloadArgument downloadArgument;

        public BeforeSelectedDataRetrievedEvent(Plugin.DownloadArgument downloadArgs)
        {
            this.downloadArgument = downloadArgs;
        }

        public Plugin.DownloadArgument DownloadArgument
        {
            get { return downloadArgument; }
        }
    }


    /// <summary>
    /// Sent before populating spreadsheet ranges with DTO values
    /// Gives chance for methods to kick in and provide addition
    /// functionality e.g. save the fact that data was browsed
    /// </summary>
    public class BeforePopulateEvent : IBrowseEvent
    {
        readonly Plugin.DownloadArgument downloadArgument;

        public BeforePopulateEvent(Plugin.DownloadArgument downloadArgs)
        {
            this.downloadArgument = downloadArgs;
        }

        public Plugin.DownloadArgument DownloadArgument
        {
            get { return downloadArgument; }
        }
    }


    /// <summary>
    /// Carries whether a browse marker was added or removed. The flag is private and has no
    /// accessor, so handlers cannot read it.
    /// </summary>
    public class BrowseMarkerChangedEvent : IClientEvent
    {
        private bool _isAdded;

        public BrowseMarkerChangedEvent(bool isAdded)
        {
            _isAdded = isAdded;
        }
    }

    /// <summary>
    /// Occurs when pressing the plus button to add additional rows to a
    /// sublist to determine if the number of existing rows is enough to process the
    /// additional new rows
    /// </summary>
    public class SelectRangeFailedValidation
    {
        public readonly string FullPropertyName;

        public SelectRangeFailedValidation(string fullPropertyName)
        {
            FullPropertyName = fullPropertyName;
        }
    }

    #endregion

    #region Spreadsheet Events

    /// <summary>
    /// Occurs at the start and finish of a bulk spreadsheet operation
    /// at the start of the operation plugins should set Application.ScreenUpdating=false
    /// </summary>
    public class BulkSpreadsheetProcessingEvent : IClientEvent
    {
        public readonly bool StartProcessing;

        public BulkSpreadsheetProcessingEvent(bool startProcessing)
        {
            StartProcessing = startProcessing;
        }
    }

    #endregion

    #region RibbonActions

    public class RibbonButtonEnableEvent
    {
        public readonly bool Enable;
        public readonly object ToggleButton;

        public RibbonButtonEnableEvent(bool enable, object toggleButton)
        {
            Enable = enable;
            ToggleButton = toggleButton;
        }
    }

    public class BeforeMergingMetaDataEvent
    {
        /// <summary>
        /// These public fields use underscore names. Renaming them breaks any handler that reads
        /// them.
        /// </summary>
        public readonly ExcelBasicMetaData _excelBasicMetaData;
        public readonly MetaDataDefinition _metadataDefinition;

        public BeforeMergingMetaDataEvent(ExcelBasicMetaData excelBasicMetaData,
            MetaDataDefinition metadataDefinition)
        {
            // The null check runs in the constructor, so handlers can rely on both metadata
            // objects being present.
            _excelBasicMetaData = excelBasicMetaData ?? throw new System.ArgumentNullException("excelBasicMetaData");
            _metadataDefinition = metadataDefinition ?? throw new System.ArgumentNullException("metadataDefinition");
        }
    }

    /// <summary>
    /// Called before array meta data ExcelMetaDataField is added to Sheet meta data
    /// </summary>
    public class OnCreateArrayRangeEvent
    {
        /// <summary>
        /// Handlers get the same ExcelMetaDataField instance, so changes they make to it show up in
        /// the sheet metadata it is about to be added to.
        /// </summary>
        public readonly ExcelMetaDataField _exmeta;
        /// <summary>
        /// The array element number is not checked, so it may be any integer.
        /// </summary>
        public readonly int _arrayElement;

        public OnCreateArrayRangeEvent(ExcelMetaDataField exmeta, int arrayElement)
        {
            _exmeta = exmeta ?? throw new System.ArgumentNullException("exmeta");
            _arrayElement = arrayElement;
        }
    }

    public class StopAllFastEntryEvent : IClientEvent
    {
        public StopAllFastEntryEvent()
        {
        }
    }

    /// <summary>
    /// Handled globally for preloading company
    /// </summary>
    public class PreloadCompanyEvent
    {
        /// <summary>
        /// Only the constructor taking a bool can set this to true.
        /// </summary>
        public readonly bool CancelCache;

        public PreloadCompanyEvent(bool cancelCache)
        {
            CancelCache = cancelCache;
        }

        public PreloadCompanyEvent()
        {
            CancelCache = false;
        }
    }
    #endregion
}
