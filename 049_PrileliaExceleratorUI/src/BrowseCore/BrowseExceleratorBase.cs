/*
 * Runs a browse and writes the chosen rows back into spreadsheet ranges. DisplayBrowse calls
 * BrowseData, and when rows come back InternalCopyResults clears ranges for downloads and works
 * out the start row from the clear option or Index. It then either hands off to a supplied
 * callback or copies each row through CopyResult into the mapped ranges. The delegates for row
 * size, multi-selection and range presence get defaults in the constructor, and
 * TieRecordSelectionToGroup can rebind them to a range group. The non-generic class fixes the
 * settings type to BrowseSettings.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Runtime.CompilerServices;
using Autofac.Events;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Ranges;
using Prilelia.Excelerator.UI.Properties;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Excelerator.UI.Views;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public abstract class BrowseExceleratorBase : BrowseExceleratorBase<BrowseSettings>
    {
        public BrowseExceleratorBase(IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName) : base(browseExceleratorBaseParams, settingsFileName)
        {
        }
    }

    public abstract class BrowseExceleratorBase<TSettings> : BrowseBaseNew<TSettings>, IBrowseEvents, IBrowseExcelerator, IBrowse
        where TSettings : BrowseSettings, new()
    {
        /// <summary>
        /// The name given at construction; SettingsFileName appends FileNamePostFix to it.
        /// </summary>
        protected string _settingsFileName;
        protected ISpreadsheetIOAPI SpreadsheetIOAPI;
        protected IReadonlyRangeGroupStatusCache RangeGroupStatusCache;
        /// <summary>
        /// Replaces the API and cache set by the constructor and sets the publisher. Fields are
        /// assigned in order, so if a later argument is null and throws, the earlier fields already
        /// hold their new values.
        /// </summary>
        public void SetBrowseDependencies(ISpreadsheetIOAPI spreadsheetIOAPI, IReadonlyRangeGroupStatusCache rangeGroupStatusCache, IEventPublisher eventPublisher)
        {
            this.SpreadsheetIOAPI = spreadsheetIOAPI ?? throw new ArgumentNullException(nameof(spreadsheetIOAPI));
            this.RangeGroupStatusCache = rangeGroupStatusCache ?? throw new ArgumentNullException(nameof(rangeGroupStatusCache));
            this.EventPublisher = eventPublisher ?? throw new ArgumentNullException(nameof(eventPublisher));
        }
        /// <summary>
        /// When this is set before InitialiseViewModel, it replaces per-row copying in
        /// InternalCopyResults and receives the view model and the start row.
        /// </summary>
        public Action<BasicBrowseViewModel, int> OnSelectedMethodToInvoke
        {
            get;
            set;
        }

        public BrowseExceleratorBase(IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName) : base(browseExceleratorBaseParams)
        {
            this._settingsFileName = settingsFileName ?? throw new System.ArgumentNullException(nameof(settingsFileName));

            this.SpreadsheetIOAPI = browseExceleratorBaseParams.SpreadsheetIOAPI ?? throw new System.ArgumentNullException(nameof(browseExceleratorBaseParams.SpreadsheetIOAPI));
            this.RangeGroupStatusCache = browseExceleratorBaseParams.RangeGroupStatusCache ?? throw new System.ArgumentNullException(nameof(browseExceleratorBaseParams.RangeGroupStatusCache));

            // The default lambdas capture this and read the fields only when invoked, so later
            // changes made by SetBrowseDependencies are picked up.
            SetDefaults();
        }

        /// <summary>
        /// Shows column filters by default even when the browse is not a download.
        /// </summary>
        public bool ForceColumnFilters;

        /// <summary>
        /// Makes multi-selection and row size follow this group's size in the cache, read fresh on
        /// each call. For example, a size of 3 gives multi-selection true and a row size of 3. A
        /// missing group gives false and 0, so InternalCopyResultsAfterClear throws on the first
        /// row from start index 1.
        /// </summary>
        protected void TieRecordSelectionToGroup(int group)
        {
            this.UseMultiSelectionDelegate = () =>
            {
                var g = this.RangeGroupStatusCache.GetData();
                return g.GroupSizes.ContainsKey(group) && g.GroupSizes[group] > 1;
            };
            this.GetRowSize = () =>
            {
                var g = this.RangeGroupStatusCache.GetData();
                if (g.GroupSizes.ContainsKey(group)) return g.GroupSizes[group];
                return 0;
            };
        }

        protected override string SettingsFileName => _settingsFileName + FileNamePostFix;

        private void SetDefaults()
        {
            // The default row size is the current row count of CurrentRange, so CurrentRange must
            // be set before GetRowSize runs.
            this.GetRowSize = () => this.SpreadsheetIOAPI.GetRowCount(this.CurrentRange.RangeName);
            // A range counts as on the sheet when the cached data has a property of that name.
            this.IsRangeOnSheetFunc = (rangeName) => RangeGroupStatusCache.GetData().PropertyExists(rangeName);
        }

        public bool IsDownload { get; set; }

        /// <summary>
        /// Used as the start row when the browse is not a download; see GetStartingPoint.
        /// </summary>
        public int Index { get; set; }

        public ExcelMetaDataField CurrentRange { get; set; }


        public bool DontClearheaders { get; set; }
        #region Events

        public event IBrowseEvents.DataSourceSetEventHandler DataSourceSet;
        public event IBrowseEvents.AfterCopyResultEventHandler AfterCopyResult;
        #endregion



        /// <summary>
        /// Used as the start line for GetLastValueInRange when the range has more than one row.
        /// </summary>
        public int OffsetInBrowseRange { get; set; }


        public Func<string, bool> IsRangeOnSheetFunc { get; set; }

        /// <summary>
        /// Returns the field names whose target ranges are on the sheet, in dictionary enumeration
        /// order; a null mapping gives null rather than an empty list.
        /// </summary>
        protected override List<string> GetRequiredFields()
        {
            if (this.RangesAndFieldsToPopulate == null) return null;

            List<string> result = new List<string>();
            foreach (var i in this.RangesAndFieldsToPopulate)
            {
                if (IsRangeOnSheetFunc(i.Key)) result.Add(i.Value);
            }

            return result;
        }
        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();

            // Appending from the current cell is allowed only when the cursor is in a range whose
            // cached size is not 1. Any exception from these calls yields false.
            this.ViewModel.AllowAppendFromCurrent = () =>
            {
                try
                {
                    int index = 0;
                    var r = this.SpreadsheetIOAPI.InAnyRange( ref index);

                    if (r == null)
                        return false;
                    else if (this.RangeGroupStatusCache.GetData().StatusList[r.RangeName].RangeSize == 1)
                        return false;

                    return true;

                }
                catch (Exception)
                {
                }

                return false;
            };

            this.ViewModel.IsDownload = this.IsDownload;
            // Filters show by default for downloads, or when ForceColumnFilters is set.
            this.ViewModel.DefaultShowColumnFilters = ForceColumnFilters || this.IsDownload;

            // Overwritten only when a callback was supplied, so a value a subclass placed in
            // DeterminedOnSelectedMethodToInvoke is otherwise kept.
            if (OnSelectedMethodToInvoke != null)
            {
                this.DeterminedOnSelectedMethodToInvoke = this.OnSelectedMethodToInvoke;
            }
        }

        /// <summary>
        /// Keys are target range names and values are the browse field names copied into them; null
        /// makes CopyResult write the primary column value into CurrentRange instead.
        /// </summary>
        protected virtual Dictionary<string, string> RangesAndFieldsToPopulate => null;

        /// <summary>
        /// Copies the first dictionary and adds every entry of the second; a key already in the
        /// first throws, with the key in the message.
        /// </summary>
        protected Dictionary<string, string> MergeDictionary(Dictionary<string, string> firstPart, Dictionary<string, string> secondPart)
        {
            var result = new Dictionary<string, string>(firstPart);

            foreach (var i in secondPart)
            {
                if (firstPart.ContainsKey(i.Key))
                {
                    throw new Exception("Merging key " + i.Key + " already exists in dictionary");
                }

                result.Add(i.Key, i.Value);
            }

            return result;
        }

        /// <summary>
        /// A delegate set by TieRecordSelectionToGroup takes precedence; otherwise multiple rows
        /// may be chosen when the current range has more than one row.
        /// </summary>
        protected override bool GetAllowMultiSelection()
        {
            if (UseMultiSelectionDelegate != null) return UseMultiSelectionDelegate();
            return this.SpreadsheetIOAPI.GetRowCount(this.CurrentRange.RangeName) > 1;
        }

        public Func<int> GetRowSize { get; set; }

        protected Action<BasicBrowseViewModel, int> DeterminedOnSelectedMethodToInvoke;


        /// <summary>
        /// The start point is computed after clearing, so an Append start reflects the range extent
        /// as ClearRanges left it.
        /// </summary>
        protected virtual void InternalCopyResults(IList selectedData)
        {
            this.ClearRanges();
            
            int startIndex = GetStartingPoint(this.ViewModel.DownloadClearOption);

            if (this.DeterminedOnSelectedMethodToInvoke != null)
            {
                this.DeterminedOnSelectedMethodToInvoke(this.ViewModel, startIndex);
            }
            else
            {
                this.InternalCopyResultsAfterClear(selectedData, startIndex);
            }
        }


        /// <summary>
        /// Clears only for downloads, and then only when the view model does not show multiple
        /// records for selection or ClearAll was chosen; DontClearheaders is passed through to the
        /// API.
        /// </summary>
        protected virtual void ClearRanges()
        {
            if (this.IsDownload)
            {
                if (!this.ViewModel.ShowMultipleRecordsForSelection || this.ViewModel.DownloadClearOption == DownloadClearOptionEnum.ClearAll)
                {
                    this.SpreadsheetIOAPI.ClearAllRanges(this.DontClearheaders);
                }
            }
        }
        
        /// <summary>
        /// Rows go to startIndex, startIndex + 1 and so on, checked against GetRowSize. For
        /// example, with start 4, size 5 and three rows, rows 4 and 5 are written and the third, at
        /// 6, throws, leaving the first two in place.
        /// </summary>
        protected virtual void InternalCopyResultsAfterClear(IList selectedData, int startIndex)
        {
            var upperBoundry = this.GetRowSize();

            int counter = 0;
            foreach (var d in selectedData)
            {
                if (startIndex + counter > upperBoundry)
                    throw new Exception($"Number of data excced range size {upperBoundry}");
                
                CopyResult(startIndex + counter, d);
                counter++;
            }
        }

        /// <summary>
        /// With a mapping, each row is an IList ordered like CurrentVisibleFields. Each range whose
        /// field is visible gets the value at that field's position, and hidden fields are skipped.
        /// For example, with visible fields [Code, Name], a mapping of CustName to Name writes
        /// row[1] to CustName.
        /// </summary>
        protected virtual void CopyResult(int lineIndex, object resultSet)
        {
            if (this.RangesAndFieldsToPopulate != null)
            {
                foreach (var i in this.RangesAndFieldsToPopulate)
                {
                    if (this.CurrentVisibleFields != null && this.CurrentVisibleFields.Contains(i.Value))
                    {
                        var offset = this.CurrentVisibleFields.IndexOf(i.Value);
                        this.InternalPutValue(lineIndex, i.Key, ((IList)resultSet)[offset], resultSet);
                    }
                }
            }
            else
            {
                this.InternalPutValue(lineIndex, this.CurrentRange.RangeName, PrimaryColumnValue(resultSet), resultSet);
            }


        }

        /// <summary>
        /// A hook for subclasses; the whole row is passed along so overrides can use other values
        /// besides the one written.
        /// </summary>
        protected virtual void InternalPutValue(int offset, string rangeName, object value, object resultset)
        {
            this.SpreadsheetIOAPI.PutValue(offset, rangeName, value);
        }

        protected void RaiseAfterCopyResultSet(int rowIndex, object item)
        {
            AfterCopyResult?.Invoke(rowIndex, item);
        }

        /// <summary>
        /// Outside downloads the start is Index, with zero or negative values treated as 1.
        /// </summary>
        public int GetStartingPoint(DownloadClearOptionEnum clearOption)
        {
            if (!this.IsDownload)
            {
                int i = this.Index;
                return i <= 0 ? 1 : this.Index;
            }

            return GetStartingPoint(clearOption, SpreadsheetIOAPI);
        }

        /// <summary>
        /// ClearAll starts at 1. AppendFromCurrent takes the index InAnyRange writes through ref,
        /// staying -1 if it is not changed. Append starts one past the key range's extent, so an
        /// extent of 12 gives 13. Any other option returns -1.
        /// </summary>
        public static int GetStartingPoint(DownloadClearOptionEnum clearOption, ISpreadsheetIOAPI spreadsheetIOAPI) 
        {
            int startIndex = -1;

            switch (clearOption)
            {
                case DownloadClearOptionEnum.ClearAll:
                    startIndex = 1;
                    break;
                
                case DownloadClearOptionEnum.AppendFromCurrent:
                    spreadsheetIOAPI.InAnyRange(ref startIndex);
                    break;

                case DownloadClearOptionEnum.Append:
                                            var rng = spreadsheetIOAPI.GetKeyRange();
                    startIndex = spreadsheetIOAPI.GetRangeExtent(rng.RangeName) + 1;
                    break;
            }

            return startIndex;
        }

        public string GetLastValueInRange<TDTOType>(Expression<Func<TDTOType, object>> expression)
        {
            if (this.RangeGroupStatusCache.GetData().PropertyExists(expression))
            {
                int startFromLine = this.RangeGroupStatusCache.GetData().StatusList.Item(expression).RangeSize == 1
                    ? 1
                    : this.OffsetInBrowseRange;
                object result = "";
                this.SpreadsheetIOAPI.GetLastValueInRange(expression, ref result, startFromLine);

                return Conversions.ToString(result);
            }

            return string.Empty;
        }

        /// <summary>
        /// Downloads get the form with clear options; other browses get the plain form.
        /// </summary>
        protected override AdvBrowseForm BrowseFormFactory()
        {
            if (!IsDownload)
            {
                return new AdvBrowseForm();
            }
            else
            {
                return new DownloadBrowseForm();
            }
        }

        /// <summary>
        /// Stores the field under the current counter and then increments it, so calls starting
        /// from 0 number the fields 0, 1, 2; a repeated field throws from Dictionary.Add.
        /// </summary>
        protected void AddToFieldDictionary(ref Dictionary<string, int> fldDict, string @field, ref int cnt)
        {
            fldDict.Add(@field, cnt);
            cnt += 1;
        }

        /// <summary>
        /// A null result from BrowseData skips copying and returns false.
        /// </summary>
        public bool DisplayBrowse()
        {
            var selData = this.BrowseData();
            if (selData != null) this.InternalCopyResults(selData.DataRows);

            return selData != null;
        }
    }
}
