/*
 * Abstract base for a spreadsheet-facing API. It combines shared range bookkeeping with sheet
 * operations that subclasses supply through abstract members such as DeleteRange, UpdateRangeName,
 * ResizeDetailRange and MoveCellDirection. The constructor takes the sheet IO, the range status
 * cache and the range-name helper from one SpreadsheetIOAPI. The methods then compare field
 * metadata from the cache against the workbook's defined names. After bulk changes to ranges, a
 * SpreadsheetStateChangedEvent is published. A BulkSpreadsheetProcessingEvent suspends fast entry
 * when processing starts and resumes it when processing ends.
 */
namespace Prilelia.Excelerator.Core
{
    using Autofac.Events;
    using Prilelia.Excelerator.Types.Configuration;
    using Prilelia.Excelerator.Types.Events;
    using Prilelia.Excelerator.Types.Interfaces;
    using Prilelia.Excelerator.Types.MetaData;
    using Prilelia.Excelerator.Types.Metadata;
    using Prilelia.Excelerator.Types.Ranges;
    using Microsoft.VisualBasic;
    using System;
    using System.Collections.Generic;
    using System.Linq;

    public abstract class SpreadsheetAPIBase : ISpreadsheetAPI, ISpreadsheetDesignerAPI, IHandleEvent<BulkSpreadsheetProcessingEvent>
    {
        /// <summary>
        /// Taken from the SpreadsheetIOAPI at construction and used for sheet names, defined names
        /// and range validity checks.
        /// </summary>
        protected ISpreadsheetIO _spreadsheetIO;
        protected readonly SpreadsheetIOAPI SpreadsheetIOAPI;
        /// <summary>
        /// Holds the status list and the field metadata that ExcelMetadata and the range methods
        /// read on each call.
        /// </summary>
        public readonly IReadonlyRangeGroupStatusCache RangeGroupStatusCache;
        protected IRangeNames _rangeNames;
        #region First time properties
        /// <summary>
        /// May be null, because the constructor does not check it; OnResetRangeStatus then
        /// publishes nothing.
        /// </summary>
        protected IEventPublisher _eventPublisher;
        #endregion

        protected abstract void CorrectRangeNames();
        public abstract void GetEnteredCompany(ref string company);
        public abstract void StartFastEntry();
        public abstract void StopFastEntry();
        public abstract bool UndefinedRangeExist(string propertyName);
        public Action RangeAddValidationErrorHandler { get; set; }
        public Action<int> RangeAddTooltipErrorHandler { get; set; }

        /// <summary>
        /// Set only by subclasses; callers read it through IsBrowsePresent.
        /// </summary>
        protected bool InternalIsBrowsePresent;
        public abstract void CopySheet(string newSheetName);
        public abstract void RenameSheet(string newName);
        protected abstract string SheetName { get; }
        public abstract bool SaveToRangeDefinition(string fileName);
        public abstract (bool success, string msg) LoadRangeDefinition(string fileName, ExtendedRangeAttributesDTO extendedAttributes, Func<(bool isCancel, bool doDeleteIfRangeExists)> confirmIfRangeExists);
        public abstract RangeDetailsDTO AddSelectedRangeToSpreadsheet(Prilelia.Excelerator.Types.MetaData.ExcelMetaDataField excelRangeMetaData, int rowsToAdd, ExtendedRangeAttributesDTO defaultExtendedAttributes);
        public abstract bool CheckFastEntry { get; }
        public abstract bool IsEditing();
        protected abstract void UpdateRangeName(string sheetNameToUse, string currentRangeName, string rangeNameToUse);

        public abstract bool CreateWorksheet(string afterWorkseeht, string worksheetName, Func<string, bool> funcIfWorksheetExists);

        public abstract void DeleteRange(string rangeName, ExtendedRangeAttributesDTO extendedAttributes);

        public abstract int ActiveSheetTotalRows();

        public abstract void AddMarkerToWorkbook(string marker);

        public abstract void DeleteMarkerFromWorkbook(string marker);

        public abstract void ExportActiveSheet(string fullPath, EnumFileSaveFormat fileSaveFormat);

        protected abstract string DateFormat();
        public abstract string GetUndefinedStringRangeValue(string propertyName, int index);

        public abstract void ClearCurrentRow();

        public abstract bool IsMarkerAdded(string component);

        protected abstract void ResizeDetailRange(ExcelMetaDataField excelMeta, int newSize, ExtendedRangeAttributesDTO extendedAttributes);
        public event ISpreadsheetAPI.ValueEnteredEventEventHandler ValueEnteredEvent;
        /// <summary>
        /// Publishes a state-changed event so that listeners can rebuild range status; this does
        /// nothing when no publisher was supplied.
        /// </summary>
        protected void OnResetRangeStatus()
        {
            _eventPublisher?.Publish(new SpreadsheetStateChangedEvent());
        }

        /// <summary>
        /// Passes the entered text to every subscriber; nothing happens when there are none.
        /// </summary>
        protected void RaiseValueEnteredEvent(string enteredValue)
        {
            ValueEnteredEvent?.Invoke(enteredValue);
        }
        /// <summary>
        /// Reads the cache on each call, so every loop over the metadata sees the cache's current
        /// data.
        /// </summary>
        protected ExcelMetaDataDTO ExcelMetadata()
        {
            return RangeGroupStatusCache.GetData().ExcelMetaData;
        }
        public abstract void SuspendFastEntry();
        public abstract void ResumeFastEntry();


        protected SpreadsheetAPIBase(
                                        SpreadsheetIOAPI spreadsheetIoapi,
                                        IEventPublisher eventPublisher
                                    )
        {
            _eventPublisher = eventPublisher;
            // Only the IO API is required; its SpreadsheetIO, RangeGroupStatusCache and RangeNames
            // are read once here and kept.
            SpreadsheetIOAPI = spreadsheetIoapi ?? throw new ArgumentNullException(nameof(spreadsheetIoapi));
            _spreadsheetIO = spreadsheetIoapi.SpreadsheetIO;
            RangeGroupStatusCache = spreadsheetIoapi.RangeGroupStatusCache;
            _rangeNames = spreadsheetIoapi.RangeNames;
        }

        /// <summary>
        /// update the range version in spreadsheet rangesname, and excel meta object
        /// </summary>
        public virtual void UpdateRangeVersion()
        {
            // Leaves range names and metadata untouched when the sheet IO reports an invalid
            // state.
            if (!_spreadsheetIO.ValidState())
            {
                return;
            }

            string sheetName = ExcelRangeNames.MultiTabSheetPrefix(_spreadsheetIO.SheetName);

            // Every defined name is checked in turn, whether or not it carries this sheet's
            // prefix.
            List<string> sheetDefinedNames = _spreadsheetIO.DefinedNameList(true);
            foreach (string rangeName in sheetDefinedNames)
            {
                string rngName = rangeName;
                // Strips the sheet prefix only when the name starts with it, so the bare name can
                // be compared with the stored previous names.
                if (rngName.IndexOf(sheetName) == 0)
                {
                    rngName = rngName.Replace(sheetName, string.Empty);
                }

                // Null names are treated as empty strings on both sides. A field matches on either
                // its previous-version range name or its previous full range name.
                IEnumerable<ExcelMetaDataField> matchingFields = from item in ExcelMetadata()
                                                           where (item.ExcelData.PreviousVersionRangeName ?? "") == (rngName ?? "") || (item.PreviousFullRangeNameToUse ?? "") == (rngName ?? "")
                                                           select item;

                // When several fields match, only the first is renamed. The spreadsheet name is
                // replaced with the field's full property name, which becomes its range name.
                if (matchingFields.Any())
                {
                    matchingFields.ElementAtOrDefault(0).RangeName = matchingFields.ElementAtOrDefault(0).PropertyName.FullName();

                    // The rename receives the original defined name, still carrying its prefix,
                    // together with the field's new full name.
                    UpdateRangeName(sheetName, rangeName, matchingFields.ElementAtOrDefault(0).PropertyName.FullName());
                }
            }
            // Published once after all defined names are processed, even when no field matched.
            OnResetRangeStatus();
        }

        public List<string> GetUnusedRanges()
        {
            List<string> unused = new List<string>();

            // Add the sheet name.
            List<string> sheetPrefixes = _spreadsheetIO.GetSheetsName()
                .Select(sName => ExcelRangeNames.MultiTabSheetPrefix(sName)).ToList();

            string rangeToCheck;
            string actualRangeName = string.Empty;
            bool found;

            var spreadsheetDefinedNames = _spreadsheetIO.DefinedNameList(false);
            foreach (string definedName in spreadsheetDefinedNames)
            {
                found = false;
                bool suffixMatched = false;
                // A defined name counts as used when it ends with a field's RangeName and the text
                // left after removing that name is a known sheet prefix. For example, prefix P
                // plus "Amount" is used when P is a sheet prefix. It is unused when "Amount"
                // matches but P belongs to no sheet.
                foreach (ExcelMetaDataField detail in ExcelMetadata())
                {
                    if (definedName.EndsWith(detail.RangeName))
                    {
                        actualRangeName = detail.RangeName;
                        found = true;
                    }

                    if (found)
                    {
                        rangeToCheck = Strings.Replace(definedName, actualRangeName, "");

                        if (sheetPrefixes.Contains(rangeToCheck))
                        {
                            // Leaves found set to true, so this defined name is not reported as
                            // unused.
                            break;
                        }

                        suffixMatched = true;
                        found = false;
                    }
                }

                // Names that match no field at all are not reported by this check; only suffix
                // matches that lack a valid sheet prefix are.
                if (suffixMatched && !found)
                {
                    unused.Add(definedName);
                }

                // Ranges that the sheet IO reports as invalid are reported as well, so one name
                // can appear twice in the result.
                if (!_spreadsheetIO.IsValidRange(definedName))
                {
                    unused.Add(definedName);
                }
            }

            return unused;
        }

        public void DeleteRangeFromSpreadsheet(ref PropertyName propertyName, ExtendedRangeAttributesDTO extendedAttributes)
        {
            // The metadata indexer is keyed by the property's full name. The sheet range is
            // deleted first, and its status entry is removed afterwards if one exists.
            ExcelMetaDataField excelMeta = ExcelMetadata()[propertyName.FullName()];
            RangeGroupStatusDTO rangeStatus = RangeGroupStatusCache.GetData();
            DeleteRange(_rangeNames.FullRangeName(excelMeta), extendedAttributes);
            if (rangeStatus.PropertyExists(propertyName))
            {
                rangeStatus.StatusList.Remove(propertyName.FullName());
            }
        }

        public (int, string) SelectRange(PropertyName propertyName)
        {
            return (SpreadsheetIOAPI.SelectRange(propertyName));
        }

        public bool IsBrowsePresent => InternalIsBrowsePresent;

        /// <summary>
        /// Sizes of zero or less change nothing. Otherwise fast entry is stopped for the duration
        /// of the resize and restarted only if it was on before.
        /// </summary>
        public void ResizeDetailRanges(ref int newSize, ExtendedRangeAttributesDTO extendedAttributes)
        {
            RangeGroupStatusDTO rangeStatus = RangeGroupStatusCache.GetData();
            if (newSize > 0)
            {
                bool fastEntry = CheckFastEntry;
                if (fastEntry)
                {
                    StopFastEntry();
                }

                foreach (ExcelMetaDataField excelMeta in ExcelMetadata())
                {
                    // Only Detail and HeaderDetail fields that already have a status entry are
                    // resized.
                    if (rangeStatus.PropertyExists(excelMeta.PropertyName) &&
                        (excelMeta.ExcelData.HeaderDetailIndicator == HeadDetailInd.HeaderDetail ||
                         excelMeta.ExcelData.HeaderDetailIndicator == HeadDetailInd.Detail))
                    {
                        ResizeDetailRange(excelMeta, newSize, extendedAttributes);
                    }
                }
                OnResetRangeStatus();

                // Size checks run after the event is published, and their errors are appended to
                // any validation errors already stored.
                rangeStatus.ValidationErrors
                    .AddRange(rangeStatus.CheckRangeSizes(ExcelMetadata()));

                if (fastEntry)
                {
                    StartFastEntry();
                }
            }
        }

        /// <summary>
        /// Adjusts the caller's two flags to the field's kind and row count, then stores the
        /// heading text the field will use. For example, a HeaderDetail field with 3 rows and both
        /// flags true ends with only column headings; with 1 row it gets no column headings, and
        /// its labels keep the value passed in.
        /// </summary>
        public void SetRangeHeading(Prilelia.Excelerator.Types.MetaData.ExcelMetaDataField excelRangeMetaData,
                                    ref bool addColumnHeadings,
                                    ref bool addHeaderLabels,
                                    int rowCount)
        {
            const string underscore = "_";
            const string space = " ";

            string rangeHeading;
            bool addHeaderLabelsCopy = addHeaderLabels;
            // Fields that are neither Detail nor HeaderDetail never get column headings.
            if (excelRangeMetaData.ExcelData.HeaderDetailIndicator != HeadDetailInd.Detail && excelRangeMetaData.ExcelData.HeaderDetailIndicator != HeadDetailInd.HeaderDetail)
            {
                addColumnHeadings = false;
            }
            
            if (rowCount != 1 || excelRangeMetaData.ExcelData.HeaderDetailIndicator == HeadDetailInd.Detail)
            {
                addHeaderLabels = false;
            }

            if (excelRangeMetaData.ExcelData.HeaderDetailIndicator == HeadDetailInd.HeaderDetail && rowCount == 1)
            {
                addColumnHeadings = false;
            }

            // A Detail field that can be a header and has one row behaves like a header: it gets
            // no column headings, and its label flag is restored to the caller's value.
            if (excelRangeMetaData.ExcelData.HeaderDetailIndicator == HeadDetailInd.Detail)
            {
                if (excelRangeMetaData.ExcelData.CanBeHeader)
                {
                    if (rowCount == 1)
                    {
                        addColumnHeadings = false;
                        addHeaderLabels = addHeaderLabelsCopy;
                    }
                }
            }

            if (addColumnHeadings || addHeaderLabels)
            {
                // The heading comes from the explicit RangeHeading, then from the Description, and
                // otherwise from the range name with underscores turned into spaces.
                if (!string.IsNullOrEmpty(excelRangeMetaData.ExcelData.RangeHeading))
                {
                    rangeHeading = excelRangeMetaData.ExcelData.RangeHeading;
                }
                else if (!string.IsNullOrEmpty(excelRangeMetaData.ExcelData.Description))
                {
                    rangeHeading = excelRangeMetaData.ExcelData.Description;
                }
                else
                {
                    rangeHeading = Strings.Replace(excelRangeMetaData.RangeName, underscore, space);
                }
                excelRangeMetaData.ExcelData.RangeHeading = rangeHeading;
            }
            // Column headings take precedence, so both flags are never left true together.
            if (addColumnHeadings)
            {
                addHeaderLabels = false;
            }
        }
        

        /// <summary>
        /// Moves one row down for a single-row range, otherwise one column across. It then keeps
        /// stepping one column while the active cell lies inside any range, for at most 100 steps,
        /// and stops early if a move fails.
        /// </summary>
        public void FocusToNextCell(RangeDetailsDTO addedRange)
        {
            int currentKey = 0;

            int rows = addedRange.RowCount;
            if (!MoveCellDirection(rows == 1, true))
            {
                return;
            }
            int maxLoops = 1;

            while ((SpreadsheetIOAPI.InAnyRange(ref currentKey) != null) && maxLoops <= 100)
            {
                if (maxLoops > 100)
                    break;

                if (!MoveCellDirection(rows == 1, false))
                {
                    return;
                }
                maxLoops++;
            }
        }
        
        /// <summary>
        /// Adds a status entry only when the property has none. The entry is marked single-record
        /// only when the field can be a header and has exactly one row.
        /// </summary>
        protected void AddRangeToStatusList(ExcelMetaDataField exMeta)
        {
            ExcelBasicMetaDataField excelRangeMetaData = exMeta.ExcelData;
            var rangeDetails = RangeGroupStatusCache.GetData();
            
            if (!rangeDetails.PropertyExists(excelRangeMetaData.PropertyName))
            {
                bool singleRecord = false;
                int rowCount = SpreadsheetIOAPI.GetRowCount(exMeta.PropertyName);
                if (excelRangeMetaData.CanBeHeader)
                {
                    singleRecord = rowCount == 1;
                }
                rangeDetails.StatusList.Add(new RangeStatus(excelRangeMetaData.PropertyName, rowCount, singleRecord));
            }
        }

        /// <summary>
        /// Only the first move from a header goes down a row, as (1, 0); every other move goes one
        /// column across, as (0, 1).
        /// </summary>
        protected bool MoveCellDirection(bool isHeader, bool firstTime)
        {
            if (isHeader && firstTime)
            {
                return MoveCellDirection(1, 0);
            }
            else
            {
                return MoveCellDirection(0, 1);
            }
        }

        protected abstract bool MoveCellDirection(int rows, int columns);

        public abstract bool IsRangeSelected();
        /// <summary>
        /// Each name is expanded to its full range name and deleted with an empty set of extended
        /// attributes.
        /// </summary>
        public void DeleteRanges(List<string> deleteRangeNames)
        {
            foreach (string rangeName in deleteRangeNames)
            {
                DeleteRange(_rangeNames.FullRangeName(rangeName), new ExtendedRangeAttributesDTO());
            }
        }

        /// <summary>
        /// Does nothing by default; subclasses override it to display messages.
        /// </summary>
        public virtual void ShowMessage(string message)
        {
        }

        public void Handle(BulkSpreadsheetProcessingEvent @event)
        {
            // Fast entry is suspended for the whole bulk run and resumed when the
            // end-of-processing event arrives.
            if (@event.StartProcessing)
            {

                SuspendFastEntry();
            }
            else
            {
                ResumeFastEntry();
            }
        }

        /// <summary>
        /// Spaces and hyphens become underscores, and a leading digit gets an underscore in front.
        /// For example, "3 Main-Tab" becomes "_3_Main_Tab". An empty name throws when its first
        /// character is read.
        /// </summary>
        protected string CheckSheetName(string sheetName)
        {
            string tabName = sheetName.Replace(" ", "_");
            tabName = tabName.Replace("-", "_");

            char firstChar = tabName[0];
            if (firstChar >= '0' && firstChar <= '9')
            {
                tabName = "_" + tabName;
            }

            return tabName;
        }
    }
}
