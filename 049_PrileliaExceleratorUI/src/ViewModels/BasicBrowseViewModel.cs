/*
 * View model for a browse window that lists records from an IBrowseService and lets the user pick
 * one row (single-select) or move rows between a source grid and a selected grid (multi-select).
 * LoadInitialData must run first: it reads field metadata and saved settings, fetches the rows,
 * builds the grid columns and the field tree, and sets the field list that RefreshCommand and
 * GetSelectedData rely on. Every service call goes through RunMonitoredAsyncTask, usually wrapped
 * in BeginLoading/EndLoading. Changing fields or column order saves settings through SaveSettings,
 * and two dirty flags decide whether closing the field panel also saves and reloads. OK confirms
 * the download clear option, may re-read the chosen records with extra fields, fills
 * FullSelectedData and closes the window.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using Autofac.Events;
using C1.WPF.DataGrid;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Plugin;
using Prilelia.Wpf;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;
using log4net;
using C1DataGrid = C1.WPF.DataGrid.C1DataGrid;
using C1UnitType = C1.WPF.DataGrid.DataGridUnitType;
using DataGridUnitType = Prilelia.DTO.Base.MetaData.DataGridUnitType;

namespace Prilelia.Excelerator.UI.ViewModels
{
    public class BasicBrowseViewModel : BrowseBaseViewModel
    {
        /// <summary>
        /// Raised by GetSelectedData just before the second read, with the collected keys; a
        /// handler that sets Cancel to true stops the read and leaves FullSelectedData null.
        /// </summary>
        public event Action<DownloadArgument> BeforeSelectedDataRetrieved;

        /// <summary>
        /// Raised at the end of each successful GetBrowseData, after SourceData has been replaced
        /// and its columns rebuilt.
        /// </summary>
        public event Action SourceDataChangedEvent;

        protected virtual void OnSourceDataChanged()
        {
            SourceDataChangedEvent?.Invoke();
        }

        public event Action SelectedDataChangedEvent;

        protected virtual void OnSelectedDataChanged()
        {
            SelectedDataChangedEvent?.Invoke();
        }

        /// <summary>
        /// Set to false at the start of every GetBrowseData and to true when the service returns
        /// zero rows; together with CloseWindowIfNoDataFound it decides whether the window closes
        /// at once.
        /// </summary>
        public bool NoDataFound { get; private set; }

        public void ResetColumns()
        {
            // Swaps in a new empty collection instead of clearing the old one, so anything still
            // bound to the old instance keeps its columns until ColumnCollection is read again.
            _columnCollection = new ObservableCollection<DataGridColumn>();
        }

        private const int DefaultFormMinWidth = 300;
        private const int DefaultFormMinHeight = 300;
        /// <summary>
        /// Dirty flag set by any item change in the field tree; ShowHideMenu uses it to save and
        /// re-read the data, then clears it.
        /// </summary>
        private bool _hasFieldSelectionChanged;
        /// <summary>
        /// Dirty flag for display settings (multi-select option, column filters); it makes
        /// ShowHideMenu save settings but not reload the rows.
        /// </summary>
        private bool _haveSettingsChanged;
        /// <summary>
        /// Assigned to CloseWindow in LoadInitialData so outside code can close this window.
        /// </summary>
        public Action CloseHandler;

        public BasicBrowseViewModel(IBrowseService browseService, IEventPublisher eventPublisher) : this()
        {
            // Only the browse service is required; a null event publisher is allowed, and the
            // download confirmation prompts are then skipped.
            if (browseService == null)
                throw new ArgumentNullException(nameof(browseService));

            BrowseService = browseService;
            _eventPublisher = eventPublisher;
        }

        /// <summary>
        /// Wires property-change reactions, builds every command and sets the replaceable factory
        /// delegates; the public constructor calls this first, so BrowseService is still unset
        /// while these lambdas are created, though they only use it later.
        /// </summary>
        private BasicBrowseViewModel()
        {
            // ShowMultipleRecordsForSelection is computed from this option, so its change has to
            // be announced by hand for bindings to update.
            PropertyChangedSubscription.Create(this, "SelectedMultipleRecordsOption", (c, e) =>
            {
                _haveSettingsChanged = true;
                RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get("ShowMultipleRecordsForSelection"));
            });

            // Switching to or from multi-select changes the row heights of the layout. When
            // multi-select is turned off and selected rows had been taken out of the source, they
            // are put back before the selected list is cleared, so no row is lost.
            PropertyChangedSubscription.Create(this, "ShowMultipleRecordsForSelection", (c, e) =>
            {
                RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get("FieldPanelMaxHeight"));
                RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get("SelectedGridRowHeight"));
                RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get("MultiSelectButtonsGridRowHeight"));
                if (!ShowMultipleRecordsForSelection && IsMultiSelectionAllowed && RemoveOnSelected && _sourceData != null)
                {
                    _sourceData.AddRange(SelectedData.ToList());
                    _sourceData.OnNotifyCollectionReset();
                }
                SelectedData.Clear();
            });

            PropertyChangedSubscription.Create(this, "ShowColumnFilters", (c, e) => _haveSettingsChanged = true);
            PropertyChangedSubscription.Create(this, "SourceData", (c, e) => RefreshAllButtonsEnabled());

            // Keeps the button states and the status text in step with the number of selected
            // rows.
            PropertyChangedSubscription.Create(this, "SelectedData",
                (c, e) =>
                {
                    RefreshAllButtonsEnabled();

                    if (SelectedData != null && _sourceData != null)
                    {
                        SetResultsText(_recordsRead, SelectedData.Count, FilteredRowCount, false);
                    }
                });
            // The grid reports its filtered row count here; this drives the fast-entry shortcut
            // and the status text.
            PropertyChangedSubscription.Create(this, "FilteredRowCount",
                (c, e) =>
                {
                    if (SelectedData != null && _sourceData != null)
                    {
                        // Fast entry: when the very first filter leaves exactly one row, that row
                        // is selected and OK runs at once, so the user never sees the grids.
                        if (DoingFastEntry && FilteredRowCount == 1 && IsFirstFastEntryFilter)
                        {
                            SelectAllRecordsFunc();
                            ((ICommand)OKCommand).Execute(new object());
                        }
                        else
                        {
                            // Has the user done something, so must allow the grid to show, so no more restricting FormMinHeight
                            FormMinHeight = DefaultFormMinHeight;
                            FormMinWidth = DefaultFormMinWidth;
                            IsFirstFastEntryFilter = false;
                            RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get("ShowDataGrids"));

                            SetResultsText(_recordsRead, SelectedData.Count, FilteredRowCount, false);
                        }
                    }
                });
            SelectedData = new SynchronizedObservableCollection<object>();
            // A zero minimum size lets fast entry open as a small form; otherwise the 300 by 300
            // minimum applies.
            FormMinHeight = DoingFastEntry ? 0 : DefaultFormMinHeight;
            FormMinWidth = DoingFastEntry ? 0 : DefaultFormMinWidth;

            SelectedData.CollectionChanged += (c, e) => { var b = IsLoading; };

            // In single-select mode the selected list always holds at most the first highlighted
            // grid row, which is the record OK will return; in multi-select mode highlighting does
            // not change the selection.
            SourceSelectionChanged = new RelayCommand(
                o =>
                {
                    if (!ShowMultipleRecordsForSelection)
                    {
                        SelectedData.Clear();
                        if (((C1DataGrid)o).SelectedItems.Cast<object>().Any())
                            SelectedData.Add(((C1DataGrid)o).SelectedItems.Cast<object>().ElementAt(0));
                        OKCommand.RaiseCanExecuteChanged();
                    }
                }
            );

            // Double-click in the source grid adds the highlighted rows in multi-select mode and
            // confirms the choice in single-select mode.
            SourceMouseDoubleClick = new AsyncCommand(async c =>
                {
                    if (ShowMultipleRecordsForSelection)
                        await MoveHighlightedToSelected();
                    else await OnOkSelected();
                },
                ThrowException);

            SelectedMouseDoubleClick = new AsyncCommand(async c => await MoveHighlightedFromSelected(),
                ThrowException);

            AddHighlighted = new AsyncCommand(async () => await MoveHighlightedToSelected(),
                () => SourceHighlightedItems != null && SourceHighlightedItems.Count > 0,
                ThrowException);

            RemoveAll = new AsyncCommand(async () => await DeselectAll(),
                () => SelectedData.Count > 0,
                ThrowException);

            // Enabled whenever the filtered count is zero or more; with a negative count it asks
            // RecordsVisibleInSourceFunc, and is enabled if that delegate is unset.
            AddAll = new AsyncCommand(() => SelectAllRecordsFunc(),
                () => (FilteredRowCount < 0 ? (RecordsVisibleInSourceFunc == null || RecordsVisibleInSourceFunc()) : true),
                ThrowException);

            RemoveHighlighted = new AsyncCommand(async () => await MoveHighlightedFromSelected(),
                () => SelectedHighlightedItems != null && SelectedHighlightedItems.Count > 0,
                ThrowException
            );

            ClearSearchTextCommand = new RelayCommand(c => InitialFilterValue = "", c => !string.IsNullOrEmpty(InitialFilterValue));

            // Stays disabled until LoadInitialData has stored the visible field list, because a
            // refresh re-reads with that list.
            RefreshCommand = new AsyncCommand(async c => await RefreshBrowse(), c => _lastVisibleFields != null);

            ToggleFieldShowState = new RelayCommand(o => ShowHideMenu(Convert.ToBoolean(o)));
            OKCommand = new AsyncCommand(async () => await OnOkSelected(), AllowOK, ThrowException);

            ColumnsReordered = new RelayCommand(ReorderColumns);
            // Default runner for service work; it can be replaced. Its arguments are the work, the
            // service args passed to that work, and the caption shown while it runs.
            RunMonitoredAsyncTask = RunAsyncTaskInThisView;

            SourceHighlightedItems = new List<List<object>>();
            SelectedHighlightedItems = new ObservableCollection<object>();
            SelectedHighlightedChanged = new RelayCommand(_ => RemoveHighlighted.RaiseCanExecuteChanged());

            // Factories for the service argument objects. GetBrowseData and GetSelectedData cast
            // their results to BrowseGetDataArgs, so a replacement must still return that type.
            CreateBrowseDataArgs = justFields => new BrowseGetDataArgs(justFields);
            CreateGetSelectedDataArgs = (getCodes, justFields) => new BrowseGetDataArgs(getCodes, justFields);
            // By default the key for the second read is the primary column text, from
            // GetPrimaryColumnValue.
            GetSecondPhaseKey = PrimaryColumnValue;
        }

        public async Task SelectOKAsync()
        {
            await OnOkSelected();
        }

        /// <summary>
        /// async void, so an exception thrown after the first await is not returned to the caller;
        /// SelectOKAsync gives callers a Task to await instead.
        /// </summary>
        public override async void SelectOK()
        {
            await OnOkSelected();
        }

        /// <summary>
        /// Re-evaluates the can-execute state of the buttons whose state depends on the source
        /// data, the selection or the saved field list.
        /// </summary>
        private void RefreshAllButtonsEnabled()
        {
            OKCommand.RaiseCanExecuteChanged();
            AddAll.RaiseCanExecuteChanged();
            RemoveAll.RaiseCanExecuteChanged();
            RefreshCommand.RaiseCanExecuteChanged();
        }

        public bool IsDownload { get; set; }

        /// <summary>
        /// Reads the stored settings first; in multi-select mode a clear option that differs from
        /// the stored one is saved, keeping the stored visible fields.
        /// </summary>
        protected virtual async Task OnOkSelected()
        {
            BrowseSettings settings = await GetSettingsWithAdorner().ConfigureAwait(true);
            if (ShowMultipleRecordsForSelection && settings.DownloadClearOption != DownloadClearOption)
                await SaveSettings(settings.VisibleFields).ConfigureAwait(true);

            // The prompt names detail ranges when headers are kept, otherwise all ranges.
            var rangeMessage = DontClearHeaders ? "detail ranges" : "all ranges";

            // For a download that clears the sheet, a DisplayConfirmationEvent is published; if
            // its Result is false afterwards, OK is abandoned and the window stays open without
            // loading any data.
            if (IsDownload && ShowMultipleRecordsForSelection && DownloadClearOption == DownloadClearOptionEnum.ClearAll)
            {
                var msg = new DisplayConfirmationEvent($"Do you want to clear {rangeMessage} on the sheet?");
                _eventPublisher?.Publish(msg);
                if (!msg.Result)
                    return;
            }

            if (IsDownload && !ShowMultipleRecordsForSelection && DownloadClearOption == DownloadClearOptionEnum.ClearAll)
            {
                var msg = new DisplayConfirmationEvent("Confirm Download ?");
                _eventPublisher?.Publish(msg);
                if (!msg.Result)
                    return;
            }
            // The result is set before GetSelectedData runs, so it is already OK if that call
            // throws or its event handler cancels.
            Result = MessageBoxWindowResult.OK;
            await GetSelectedData();
            CloseWindow();
        }

        private string _initialFilterValue;

        public string InitialFilterValue
        {
            get => _initialFilterValue;
            // Setting the text also updates whether the clear-search button is enabled.
            set
            {
                _initialFilterValue = value;
                ClearSearchTextCommand.RaiseCanExecuteChanged();
            }
        }

        /// <summary>
        /// OK needs at least one selected row and the field panel must be closed; a null
        /// SelectedData yields false through the null-conditional comparison.
        /// </summary>
        protected virtual bool AllowOK()
        {
            return SelectedData?.Count > 0 && !ShowFieldsToggleState;
        }

        public bool CloseWindowIfNoDataFound { get; set; }

        private IEventPublisher _eventPublisher;

        protected readonly IBrowseService BrowseService;

        private IList _sourceHighlightedItems;

        public IList SourceHighlightedItems
        {
            get => _sourceHighlightedItems;
            set
            {
                _sourceHighlightedItems = value;
                AddHighlighted.RaiseCanExecuteChanged();
            }
        }

        private IList _selectedHighlightedItems;

        public IList SelectedHighlightedItems
        {
            get => _selectedHighlightedItems;
            set
            {
                _selectedHighlightedItems = value;
                AddHighlighted.RaiseCanExecuteChanged();
            }
        }

        public Func<Func<TaskServiceArgs, Task>, TaskServiceArgs, string, Task> RunMonitoredAsyncTask;

        private IEnumerable<BrowseMetadata> _availableFields;
        private IDictionary<string, int> _lastVisibleFields;
        public ReadOnlyCollection<string> CurrentVisibleFields;

        public bool DefaultShowColumnFilters { get; set; }

        /// <summary>
        /// Applies stored settings to the view model. Column filters stay off in fast entry
        /// whatever was stored. AppendFromCurrent falls back to ClearAll when
        /// AllowAppendFromCurrent reports it is not available.
        /// </summary>
        protected virtual void CopySettingsToVM(BrowseSettings settings)
        {
            SelectedMultipleRecordsOption = settings.UserSelectedMultiSelectBrowse;
            ShowColumnFilters = !IsFastEntry && settings.ShowColumnsFilters;
            DownloadClearOption = settings.DownloadClearOption;
            ShowGroupByArea = settings.ShowGroupByArea;
            LeftFormPosition = settings.Left;
            TopFormPosition = settings.Top;
            if ((DownloadClearOption == DownloadClearOptionEnum.AppendFromCurrent) && (!IsAppendFromCurrentEnabled))
                DownloadClearOption = DownloadClearOptionEnum.ClearAll;
        }

        /// <summary>
        /// Re-reads with the last saved field list and forces the service to refresh.
        /// </summary>
        protected async Task RefreshBrowse()
        {
            await GetBrowseData(_lastVisibleFields, true).ConfigureAwait(true);
        }

        /// <summary>
        /// Order matters here: metadata first, then settings, then data. The field tree needs both
        /// the metadata and the visible field list, and the stored list becomes _lastVisibleFields,
        /// which enables refresh.
        /// </summary>
        public virtual async Task LoadInitialData()
        {
            RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get("IsLoading"));

            CloseHandler = CloseWindow;
            // With HideFormWhenFirstLoading the main content stays hidden until loading has
            // finished.
            if (HideFormWhenFirstLoading)
                MainDisplayVisible = false;

            await RunMonitoredAsyncTask(async serviceArgs =>
                                        {
                                            IEnumerable<BrowseMetadata> metadata = await BrowseService.GetAvailableFields(serviceArgs as BrowseServiceArgs).ConfigureAwait(true);
                                            _availableFields = metadata;
                                        }, new BrowseServiceArgs(), "Loading metadata").ConfigureAwait(true);

            BrowseSettings settings = await GetSettingsWithAdorner();

            CopySettingsToVM(settings);
            await GetBrowseData(settings.VisibleFields).ConfigureAwait(true);

            _lastVisibleFields = settings.VisibleFields;

            RefreshAllButtonsEnabled();
            ShowBrowseContent = true;

            FieldsForTreeview = BuildFieldTreeView(_availableFields, settings.VisibleFields);
            RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get("FieldsForTreeview"));
            RaiseOnPropertyChanged("InitialFilterValue");

            if (HideFormWhenFirstLoading)
                MainDisplayVisible = true;

            // Callers can ask for all rows to be selected as soon as they are loaded.
            if (AllRecordsSelected)
                await SelectAllRecordsFunc();
        }

        public bool AllRecordsSelected { get; set; }

        /// <summary>
        /// Loads the stored settings only to take the stored window position; the other values are
        /// returned but not applied.
        /// </summary>
        public async Task<BrowseSettings> GetPositionSettings()
        {
            var settings = await GetSettings();
            LeftFormPosition = settings.Left;
            TopFormPosition = settings.Top;
            return settings;
        }

        /// <summary>
        /// With no stored settings, defaults are built from the service's default visible fields.
        /// ShowColumnsFilters is then overwritten with DefaultShowColumnFilters, whatever
        /// CreateDefaultSettings set.
        /// </summary>
        protected async Task<BrowseSettings> GetSettings()
        {
            var serviceArgs = new BrowseServiceArgs();
            BrowseSettings settings = await BrowseService.GetSettings(serviceArgs).ConfigureAwait(true);
            if (settings == null)
            {
                IDictionary<string, int> cachedFieldList = await BrowseService.GetDefaultVisibleFields(serviceArgs).ConfigureAwait(true);
                settings = CreateDefaultSettings(cachedFieldList);
                settings.VisibleFields = cachedFieldList;
                settings.ShowColumnsFilters = DefaultShowColumnFilters;
                settings.UserSelectedMultiSelectBrowse = DefaultMultiSelection;
            }
            return settings;
        }

        /// <summary>
        /// Runs GetSettings under the monitored-task runner so a loading indicator shows; the
        /// result comes out through the captured variable, and null is returned if the work never
        /// runs.
        /// </summary>
        protected async Task<BrowseSettings> GetSettingsWithAdorner()
        {
            BrowseSettings browseSettings = null;

            await RunMonitoredAsyncTask(async serviceArgs =>
            {
                BeginLoading();
                browseSettings = await GetSettings();
                EndLoading();
            }, new BrowseServiceArgs(), "Loading metadata").ConfigureAwait(true);
            return browseSettings;
        }

        protected virtual BrowseSettings CreateDefaultSettings(IDictionary<string, int> visibleFields)
        {
            var settings = BrowseService.CreateSettingsInstance();
            settings.VisibleFields = visibleFields;
            settings.ShowColumnsFilters = false;
            settings.UserSelectedMultiSelectBrowse = DefaultMultiSelection;
            return settings;
        }

        /// <summary>
        /// Builds the field tree for the field panel. A field is marked visible, with its stored
        /// display order, when its name is a key in visibleFields. Fields with an empty category go
        /// at the top level; the others are copied under one category node for each distinct
        /// category. For example, Code with no category and Price and Cost in category Money give a
        /// root with Code and a Money node holding Price and Cost. Roots are sorted by Category.
        /// </summary>
        private ObservableItemsCollection<ExtendedBrowseFieldMetadata> BuildFieldTreeView(IEnumerable<BrowseMetadata> fieldList, IDictionary<string, int> visibleFields)
        {
            var allFieldsExtended = new ObservableCollection<ExtendedBrowseFieldMetadata>();
            foreach (var field in fieldList)
            {
                var viewModelField = new ExtendedBrowseFieldMetadata(field);

                if (visibleFields.TryGetValue(field.Name, out int displayOrder))
                {
                    viewModelField.IsVisible = true;
                    viewModelField.FieldMetaData.DisplayOrder = displayOrder;
                }
                allFieldsExtended.Add(viewModelField);
            }

            var buildtree = new ObservableItemsCollection<ExtendedBrowseFieldMetadata>();
            ExtendedBrowseFieldMetadata viewmodels;

            foreach (var match in allFieldsExtended.GroupBy(x => x.FieldMetaData.Category))
            {
                if (string.IsNullOrWhiteSpace(match.Key))
                {
                    foreach (ExtendedBrowseFieldMetadata allFieldExtended in match)
                    {
                        buildtree.Add(allFieldExtended);
                    }
                }
                else
                {
                    viewmodels = new ExtendedBrowseFieldMetadata(match.Key);

                    foreach (var allFieldExtended in match)
                    {
                        ExtendedBrowseFieldMetadata viewModel = new ExtendedBrowseFieldMetadata(allFieldExtended.FieldMetaData);
                        viewModel.IsVisible = allFieldExtended.IsVisible;
                        viewmodels.Children.Add(viewModel);
                    }
                    buildtree.Add(viewmodels);
                }
            }
            var ordertree = new ObservableItemsCollection<ExtendedBrowseFieldMetadata>();

            foreach (var item in buildtree.OrderBy(f => f.Category).ToList())
            {
                ordertree.Add(item);
            }

            // Any item change reported by the finished tree marks the field selection as dirty,
            // for ShowHideMenu to act on.
            ordertree.ItemPropertyChangedEvent += (_, __) => _hasFieldSelectionChanged = true;
            return ordertree;
        }

        /// <summary>
        /// A negative count leaves its part out. For example 120 read, 3 selected and 40 shown in
        /// multi-select mode give "120 records read, 3 selected, 40 after filter"; the selected
        /// part appears only in multi-select mode.
        /// </summary>
        private void SetResultsText(int recordsRead, int recordsSelected, int recordsShown, bool wasCancelled)
        {
            var resultText = new StringBuilder();
            if (recordsRead >= 0)
                resultText.Append($"{recordsRead} records read");

            if (ShowMultipleRecordsForSelection && recordsSelected >= 0)
                resultText.Append($", {recordsSelected} selected");

            if (recordsShown >= 0)
                resultText.Append($", {recordsShown} after filter");

            if (wasCancelled)
                resultText.Append("Read was cancelled");

            ResultText = resultText.ToString();
        }

        /// <summary>
        /// Reads the rows for the given fields, replaces SourceData and rebuilds both column sets
        /// from the returned metadata. The field list becomes names sorted by display order, so
        /// {Code: 2, Name: 1} becomes [Name, Code].
        /// </summary>
        public async Task GetBrowseData(IDictionary<string, int> visibleFields, bool forceRefresh = false)
        {
            NoDataFound = false;
            var justFields = visibleFields.OrderBy(x => x.Value).Select(x => x.Key).ToList();

            await RunMonitoredAsyncTask(async serviceArgs =>
            {
                BeginLoading();
                GetDataResult result = null;

                try
                {
                    var browseServiceArgs = serviceArgs as BrowseGetDataArgs;
                    browseServiceArgs.ForceRefresh = forceRefresh;
                    browseServiceArgs.ProgressAction = ProgressEventHandler;
                    result = await BrowseService.GetData(browseServiceArgs).ConfigureAwait(true);
                }
                catch (Exception ex)
                {
                    // Service failures are rethrown wrapped, with the original as inner exception.
                    throw new Exception("Browse service get data error: " + ex.Message, ex);
                }

                _sourceData = new SynchronizedObservableCollection<object>(result.BrowseData);

                if (_sourceData == null)
                {
                    throw new NullReferenceException("Source data is null");
                }

                if (_sourceData.Count == 0)
                    NoDataFound = true;

                _recordsRead = _sourceData.Count;

                string limitOverText = string.Empty;

                // ResultText is then replaced by the plain "N records read." form, and the change
                // is raised by hand.
                SetResultsText(_sourceData.Count, -1, -1, serviceArgs.WasCancelled);
                ResultText = $"{_sourceData.Count} records read. {limitOverText}";
                RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get("ResultText"));

                // Source and selected grids get separate column objects built from the same
                // metadata, since a column instance belongs to only one grid.
                SetColumnsToShowInDataList(ColumnCollection, result.FieldMetaData);
                SetColumnsToShowInDataList(SelectedColumnCollection, result.FieldMetaData);

                foreach (var column in SelectedColumnCollection)
                    column.Width = DataGridLength.Auto;

                // SourceData has no setter, so bindings learn of the new collection only from this
                // explicit notification.
                RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get("SourceData"));
                foreach (var column in ColumnCollection)
                    column.Width = new DataGridLength(double.NaN, C1UnitType.Auto);

                OnSourceDataChanged();
                // This list is what GetSelectedData checks required fields against, so it must
                // match the columns just read.
                CurrentVisibleFields = new ReadOnlyCollection<string>(justFields.ToList());

                EndLoading();
            }, CreateBrowseDataArgs(justFields), "Getting data").ConfigureAwait(true);

            // The close happens after loading because it has to happen before the window is shown.
            if (_sourceData == null)
                throw new NullReferenceException("Source Data is null");

            // This has to be done here, as it has to be before the window is loaded
            // Browses can take some time to load...
            if (NoDataFound && CloseWindowIfNoDataFound)
            {
                Result = MessageBoxWindowResult.Cancel;

                CloseWindow();
            }
        }

        /// <summary>
        /// Shows service progress text in the loading indicator when one exists; otherwise the
        /// message is dropped.
        /// </summary>
        private void ProgressEventHandler(string message)
        {
            if (AsyncAdornerStatusViewModel != null)
            {
                AsyncAdornerStatusViewModel.ProgressText = message;
            }
        }

        /// <summary>
        /// Saves a snapshot of the current display state with the given field list; the service
        /// call is synchronous, so it runs on a worker thread under the monitor.
        /// </summary>
        public Task SaveSettings(IDictionary<string, int> fields)
        {
            return RunMonitoredAsyncTask(serviceArgs => Task.Run(() => BrowseService.SaveSettings(serviceArgs as BrowseSaveSettingsArgs)), new BrowseSaveSettingsArgs(CreateSaveSettings(fields)), "Saving settings");
        }

        /// <summary>
        /// Read-modify-write: loads the stored or default settings, changes only Left and Top, and
        /// saves them again, so the other stored values stay as they were. If GetSettings fails,
        /// res.Result rethrows that failure wrapped in an AggregateException inside the
        /// continuation.
        /// </summary>
        public Task SavePositionSettings(double left, double top)
        {
            return RunMonitoredAsyncTask(serviceArgs =>
            {
                return
                    GetSettings().ContinueWith(res =>
                    {
                        BrowseSettings currentSettings = res.Result;
                        currentSettings.Left = left; currentSettings.Top = top;
                        TopFormPosition = top; LeftFormPosition = left;
                        BrowseService.SaveSettings(new BrowseSaveSettingsArgs(res.Result));
                    }
                    );
            }, new BrowseGetDataArgs(), "Saving settings");
        }

        /// <summary>
        /// Copies the current view model state into a new settings object, the reverse of
        /// CopySettingsToVM.
        /// </summary>
        protected virtual BrowseSettings CreateSaveSettings(IDictionary<string, int> fields)
        {
            var settings = BrowseService.CreateSettingsInstance();
            settings.VisibleFields = fields;
            settings.ShowColumnsFilters = ShowColumnFilters;
            settings.UserSelectedMultiSelectBrowse = SelectedMultipleRecordsOption;
            settings.DownloadClearOption = DownloadClearOption;
            settings.ShowGroupByArea = ShowGroupByArea;
            settings.Left = LeftFormPosition;
            settings.Top = TopFormPosition;
            return settings;
        }

        /// <summary>
        /// Called when the field panel is toggled. Opening it only shows the list. Closing it saves
        /// settings if anything changed, and re-reads the data only when the field selection
        /// changed, because only then do the columns differ.
        /// </summary>
        private async void ShowHideMenu(bool show)
        {
            ShowFieldsToggleState = show;
            OKCommand.RaiseCanExecuteChanged();

            if (show == true)
            {
                ShowFieldList = true;
            }
            else
            {
                if (_hasFieldSelectionChanged || _haveSettingsChanged)
                {
                    // Visible fields are collected from top-level fields and from the children of
                    // category nodes; a name found twice makes Dictionary.Add throw an
                    // ArgumentException.
                    var visibleFields = FieldsForTreeview.Where(f => f.IsVisible && !f.IsCategory).ToDictionary(exBrMeta => exBrMeta.Name, exBrMeta => exBrMeta.FieldMetaData.DisplayOrder);
                    foreach (var v in FieldsForTreeview.Where(f => f.IsCategory).SelectMany(a => a.Children).Where(x => x.IsVisible && !x.IsCategory))
                    {
                        visibleFields.Add(v.Name, v.FieldMetaData.DisplayOrder);
                    }

                    await SaveSettings(visibleFields).ConfigureAwait(true);
                    if (_hasFieldSelectionChanged)
                    {
                        await GetBrowseData(visibleFields, true).ConfigureAwait(true);
                    }

                    _lastVisibleFields = visibleFields;
                    _hasFieldSelectionChanged = false;
                    _haveSettingsChanged = false;
                }
            }
        }

        public IPrileliaCommand ColumnsReordered { get; set; }

        /// <summary>
        /// Stores the column order after the user drags columns. Column Tag holds the metadata
        /// field name, and orders count from 1 in DisplayIndex order, so grid columns Name, Code
        /// give {Name: 1, Code: 2}.
        /// </summary>
        private async void ReorderColumns(object grid)
        {
            if (IsFieldsConfigurable())
            {
                var fields = new Dictionary<string, int>();
                int _displayOrder = 1;
                foreach (var column in ((C1DataGrid)grid).Columns.OrderBy(x => x.DisplayIndex))
                {
                    fields.Add(column.Tag.ToString(), _displayOrder++);
                }
                await SaveSettings(fields).ConfigureAwait(false);
            }
        }

        /// <summary>
        /// Rewrites each field's value to the DisplayIndex of the matching column in
        /// ColumnCollection, or 1000 when no column has that name.
        /// </summary>
        private void SetListOrder(IDictionary<string, int> fields)
        {
            var columns = new Dictionary<string, int>();
            columns = ColumnCollection.ToDictionary(c => c.Name, c => c.DisplayIndex);

            foreach (var v in fields.ToList())
            {
                fields.Remove(v.Key);
                if (columns.ContainsKey(v.Key))
                {
                    fields.Add(v.Key, columns[v.Key]);
                }
                else
                {
                    fields.Add(v.Key, 1000);
                }
            }
        }

        /// <summary>
        /// Rebuilds the given grid's columns from metadata, choosing the column type from DataType.
        /// Decimal and double with a positive Scale get a fixed format, so Scale 2 gives "0.00".
        /// Dates use the short date format "d". Text columns parse their alignment from the
        /// metadata Alignment name.
        /// </summary>
        private void SetColumnsToShowInDataList(ObservableCollection<DataGridColumn> columns, IEnumerable<BrowseMetadata> columnsToShow)
        {
            columns.Clear();
            for (int i = 0; i < columnsToShow.Count(); i++)
            {
                BrowseMetadata column = columnsToShow.ElementAt(i);
                DataGridBoundColumn dgColumn;

                switch (column.DataType)
                {
                    case "System.Decimal":
                    case "System.Double":
                        dgColumn = new DataGridNumericColumn();
                        dgColumn.HorizontalAlignment = System.Windows.HorizontalAlignment.Right;

                        if (column.Scale > 0)
                        {
                            dgColumn.Format = "0." + new String('0', column.Scale);
                        }
                        break;

                    case "System.Integer":
                        dgColumn = new DataGridNumericColumn();
                        dgColumn.HorizontalAlignment = System.Windows.HorizontalAlignment.Right;
                        break;

                    case "System.DateTime":
                    case "System.Date":
                        dgColumn = new DataGridDateTimeColumn();
                        dgColumn.HorizontalAlignment = System.Windows.HorizontalAlignment.Right;

                        dgColumn.Format = "d";

                        break;

                    default:
                        dgColumn = new DataGridTextColumn();
                        dgColumn.HorizontalAlignment = (System.Windows.HorizontalAlignment)Enum.Parse(typeof(System.Windows.HorizontalAlignment), column.Alignment.ToString());
                        break;
                }
                // Without a BoundProperty the column binds by position, so the fourth column binds
                // to "[3]"; sorting and filtering use the same path.
                string binding = (string.IsNullOrWhiteSpace(column.BoundProperty) ? $"[{i}]" : column.BoundProperty);
                dgColumn.Binding = new Binding(binding);
                dgColumn.SortMemberPath = binding;
                dgColumn.FilterMemberPath = binding;
                // The field name is kept in Tag so ReorderColumns can map grid columns back to
                // field names.
                dgColumn.Tag = column.Name;
                dgColumn.Header = (string.IsNullOrWhiteSpace(column.FriendlyName) ? column.Name : column.FriendlyName);
                if (column.Hidden)
                {
                    dgColumn.Visibility = Visibility.Hidden;
                }

                // A positive ColumnWidth sets a fixed width. Otherwise metadata Pixel becomes a C1
                // Auto width and metadata Auto becomes a Star width; any other type keeps the
                // default width.
                if (column.ColumnWidth > 0)
                {
                    dgColumn.Width = new DataGridLength(column.ColumnWidth);
                }
                else
                    switch (column.ColumnWidthType)
                    {
                        case DataGridUnitType.Pixel:
                            dgColumn.Width = new DataGridLength(1, C1UnitType.Auto);
                            break;
                        case DataGridUnitType.Auto:
                            dgColumn.Width = new DataGridLength(1, C1UnitType.Star);
                            break;
                    }
                columns.Add(dgColumn);
            }
        }

        #region FieldsForTreeview

        public ObservableItemsCollection<ExtendedBrowseFieldMetadata> FieldsForTreeview { get; private set; }

        #endregion FieldsForTreeview

        #region ' SourceData '

        public int SelectedSourceIndex
        {
            get => _selectedSourceIndex;
            set => SetPropertyValue(value, ref _selectedSourceIndex, "SelectedSourceIndex");
        }

        private int _selectedSourceIndex;

        public SynchronizedObservableCollection<object> SourceData
        {
            get => _sourceData;
        }

        private SynchronizedObservableCollection<object> _sourceData;
        private readonly IList _highlightedSourceData;

        #endregion ' SourceData '

        #region ' SelectedData '

        public SynchronizedObservableCollection<object> SelectedData { get; private set; }

        public IEnumerable<object> FullSelectedData { get; protected set; }

        /// <summary>
        /// When true, selected rows leave the source list and come back when deselected; when
        /// false, the source list is not changed.
        /// </summary>
        public bool RemoveOnSelected { get; set; } = true;

        public async Task DeselectAll()
        {
            await InternalMoveFromSelectedAsync(SelectedData.ToList());
        }

        public async Task SelectAll()
        {
            await InternalMoveToSelectedAsync(SourceData.ToList());
        }

        /// <summary>
        /// Keeps source order by walking SourceData and taking only the rows that are currently
        /// highlighted.
        /// </summary>
        public async Task MoveHighlightedToSelected()
        {
            var items = SourceData.Where(x => SourceHighlightedItems.Contains(x)).ToList();
            await InternalMoveToSelectedAsync(items);
        }

        public async Task MoveItemsToSelected(List<object> values)
        {
            await InternalMoveToSelectedAsync(values);
        }

        private async Task InternalMoveToSelectedAsync(List<object> items)
        {
            await InternalMoveAsync(items, "Selecting records", InternalMoveToSelected);
        }

        /// <summary>
        /// Moves of up to 5 rows run inline. Larger moves run on a worker thread under the
        /// monitored runner, with the given caption. The bulk range calls are followed by reset
        /// notifications and explicit property changes so both grids and the buttons refresh once.
        /// </summary>
        private async Task InternalMoveAsync(List<object> items, string msg, Action<List<object>> MoveRecordsAction)
        {
            BeginLoading();
            if (items.Count <= 5)
                MoveRecordsAction(items);
            else
                await RunMonitoredAsyncTask(
                    async c => await Task.Run(() => MoveRecordsAction(items)),
                    new BrowseServiceArgs(),
                    msg)
                    .ConfigureAwait(true);

            EndLoading();

            SelectedData.OnNotifyCollectionReset();
            RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get("SelectedData"));

            if (RemoveOnSelected)
            {
                SourceData.OnNotifyCollectionReset();
                RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get("SourceData"));
            }
            RefreshAllButtonsEnabled();
        }

        /// <summary>
        /// Adds to the selected list first, then removes from the source when RemoveOnSelected is
        /// set.
        /// </summary>
        private void InternalMoveToSelected(List<object> items)
        {
            // RemoveAll triggers the CollectionChanged event, which updates the visible source index
            // so it is saved and then restored here (a rather klunky fix)
            int sourceIndex = SelectedSourceIndex;
            SelectedData.AddRange(items);
            if (RemoveOnSelected)
            {
                SourceData.RemoveRange(items);
                SelectedSourceIndex = sourceIndex;
            }
        }

        public async Task MoveHighlightedFromSelected()
        {
            var items = SelectedData.Where(x => SelectedHighlightedItems.Contains(x)).ToList();
            await InternalMoveFromSelectedAsync(items);
        }

        private async Task InternalMoveFromSelectedAsync(List<object> items)
        {
            await InternalMoveAsync(items, "Deselecting records", InternalMoveFromSelected);
        }

        /// <summary>
        /// The reverse of InternalMoveToSelected: rows go back to the end of the source list, not
        /// to their old positions, before being removed from the selected list.
        /// </summary>
        private void InternalMoveFromSelected(List<object> items)
        {
            // RemoveAll triggers the CollectionChanged event, which updates the visible source index
            // so it is saved and then restored here (a rather klunky fix)
            int sourceIndex = SelectedSourceIndex;
            if (RemoveOnSelected)
            {
                SourceData.AddRange(items);
                SelectedSourceIndex = sourceIndex;
            }
            SelectedData.RemoveRange(items);
        }

        #endregion ' SelectedData '

        #region ' ShowFieldList '

        private bool _showFieldList;

        public bool ShowFieldList
        {
            get => _showFieldList;
            set => SetPropertyValue(value, ref _showFieldList, "ShowFieldList");
        }

        #endregion ' ShowFieldList '

        #region ' BrowseHeadingText '

        private string _browseHeadingText;

        public string BrowseHeadingText
        {
            get => _browseHeadingText;
            set => SetPropertyValue(value, ref _browseHeadingText, "BrowseHeadingText");
        }

        #endregion ' BrowseHeadingText '

        #region ' AllowMultiSelect '

        public bool IsMultiSelectionAllowed { get; set; }

        public bool DefaultMultiSelection { get; set; }

        public IPrileliaCommand AddHighlighted { get; private set; }
        public IPrileliaCommand RemoveHighlighted { get; private set; }
        public IPrileliaCommand AddAll { get; private set; }
        public IPrileliaCommand SourceSelectionChanged { get; set; }
        public IPrileliaCommand RemoveAll { get; private set; }
        public IPrileliaCommand SourceMouseDoubleClick { get; private set; }
        public IPrileliaCommand SelectedHighlightedChanged { get; private set; }
        public IPrileliaCommand SelectedMouseDoubleClick { get; private set; }
        public IPrileliaCommand ToggleFieldShowState { get; private set; }
        public IPrileliaCommand ClearSearchTextCommand { get; private set; }
        public IPrileliaCommand RefreshCommand { get; private set; }

        #endregion ' AllowMultiSelect '

        #region ' IsFieldsConfigurable '

        private bool IsFieldsConfigurable()
        {
            return true;
        }

        private bool _showFieldsToggleState;

        public bool ShowFieldsToggleState
        {
            get => _showFieldsToggleState;
            set => SetPropertyValue(value, ref _showFieldsToggleState, "ShowFieldsToggleState");
        }

        private bool _selectedMultipleRecordsOption;

        public bool SelectedMultipleRecordsOption
        {
            get => _selectedMultipleRecordsOption;
            set => SetPropertyValue(value, ref _selectedMultipleRecordsOption, "SelectedMultipleRecordsOption");
        }

        /// <summary>
        /// Multi-select needs both the user's choice and permission from IsMultiSelectionAllowed.
        /// </summary>
        public bool ShowMultipleRecordsForSelection
        {
            get => SelectedMultipleRecordsOption && IsMultiSelectionAllowed;
        }

        #endregion ' IsFieldsConfigurable '

        #region ' ColumnCollection '

        public ObservableCollection<DataGridColumn> ColumnCollection { get { return _columnCollection; } }

        private ObservableCollection<DataGridColumn> _columnCollection = new ObservableCollection<DataGridColumn>();
        private readonly ObservableCollection<DataGridColumn> _selColumnCollection = new ObservableCollection<DataGridColumn>();

        #endregion ' ColumnCollection '

        #region ' SelectedColumnCollection '

        public ObservableCollection<DataGridColumn> SelectedColumnCollection
        {
            get => _selColumnCollection;
        }

        #endregion ' SelectedColumnCollection '

        #region ' MultiSelectButtonsGridRowHeight '

        /// <summary>
        /// The button row and the selected grid take no space in single-select mode.
        /// </summary>
        public GridLength MultiSelectButtonsGridRowHeight
        {
            get
            {
                if (!ShowMultipleRecordsForSelection)
                    return new GridLength(0);
                return new GridLength(40);
            }
        }

        #endregion ' MultiSelectButtonsGridRowHeight '

        #region ' SelectedGridRowHeight '

        public GridLength SelectedGridRowHeight
        {
            get
            {
                if (!ShowMultipleRecordsForSelection)
                    return new GridLength(0);
                return new GridLength(4, GridUnitType.Star);
            }
        }

        #endregion ' SelectedGridRowHeight '

        /// <summary>
        /// Guesses which row a filter text would leave, by comparing against each row's primary
        /// column text. A case-insensitive exact match stops the search and gives its position. If
        /// "ab" is tried on ABC, XAB, Q, two rows contain it and none equals it, so null and -1 are
        /// returned; a single containing row is returned with -1.
        /// </summary>
        protected virtual (object likelyRecord, int exactPosition) GetLikelyFilterEffect(string value, IList checkValueInItems)
        {
            object matchRecord = null;
            int exactMatch = -1;
            int containsMatchCount = 0;

            string filterField = value.Trim();

            int position = -1;
            foreach (var testValue in checkValueInItems)
            {
                string testString = PrimaryColumnValue((testValue));
                position++;
                if (testString != null)
                {

                    if (testString.IndexOf(filterField, StringComparison.OrdinalIgnoreCase) >= 0)
                    {
                        matchRecord = testValue;
                        ++containsMatchCount;
                    }
                    if (string.Equals(testString, filterField, StringComparison.OrdinalIgnoreCase))
                    {
                        exactMatch = position;
                        matchRecord = testValue;
                        break;
                    }
                }
            }
            // A record is dropped only when more than one row contains the text and the exact
            // match position is not above zero.
            if (containsMatchCount > 1 & exactMatch <= 0)
            {
                matchRecord = null;
            }

            return (matchRecord,exactMatch);
        }

        /// <summary>
        /// Returns null when no GetPrimaryColumnValue delegate is set; GetLikelyFilterEffect then
        /// skips that row.
        /// </summary>
        public virtual string PrimaryColumnValue(object record)
        {
            return GetPrimaryColumnValue?.Invoke(record);
        }

        public int SelectedGridMinHeight { get => 80; }

        public int SourceGridMaxHeight { get => (!ShowMultipleRecordsForSelection) ? 500 : 300; }

        /// <summary>
        /// Multi-select gives 80 plus 300, so 380; single-select gives 0 plus 500, so 500.
        /// </summary>
        public int FieldPanelMaxHeight { get => ((ShowMultipleRecordsForSelection) ? SelectedGridMinHeight : 0) + SourceGridMaxHeight; }

        public Func<object, string> GetPrimaryColumnValue;
        public Func<object, object> GetSecondPhaseKey;

        public bool AlwaysGetSelectedData;

        public virtual Func<List<string>> GetRequiredFields { get; set; }

        public ReadOnlyCollection<string> FullSelectedFields;

        /// <summary>
        /// Fills FullSelectedData and FullSelectedFields for the caller. When no GetRequiredFields
        /// delegate is set, it returns without changing either.
        /// </summary>
        protected virtual async Task GetSelectedData()
        {
            if (GetRequiredFields == null)
            {
                return;
            }

            var requiredFields = GetRequiredFields();
            // A second read happens when a required field is missing from the browse columns or
            // AlwaysGetSelectedData is set. Required [Price] with visible [Code, Name] triggers
            // it; otherwise the selected rows are used as they are.
            if ((requiredFields != null && requiredFields.Any(requiredField => !CurrentVisibleFields.Contains(requiredField))) || AlwaysGetSelectedData)
            {
                string message = AlwaysGetSelectedData ? "AlwaysGetSelectedData is true" : ("Fields required not in browse : " + string.Join(",", requiredFields.Where(requiredField => !CurrentVisibleFields.Contains(requiredField))));
                DebugAndLogMessage($"Browse {Caption} Reading data again because: {message}");

                var getCodes = new List<object>();

                foreach (var selected in SelectedData)
                {
                    // Each selected row must give a key for the second read; a null key throws
                    // before the service is called.
                    var code = GetSecondPhaseKey(selected);
                    if (code == null)
                    {
                        throw new NullReferenceException("Browse primary code not set up");
                    }

                    getCodes.Add(code);
                }
                var downloadargument = new DownloadArgument
                {
                    Parameters = getCodes,
                    Cancel = false
                };
                BeforeSelectedDataRetrieved(downloadargument);
                if (downloadargument.Cancel == true)
                {
                    FullSelectedData = null;
                    return;
                }
                BeginLoading();
                IEnumerable<object> selData = null;
                await RunMonitoredAsyncTask(async serviceArgs =>
                                            {
                                                var x = serviceArgs as BrowseGetDataArgs;
                                                x.ProgressAction = ProgressEventHandler;
                                                List<object> data = await BrowseService.GetSelectedData(x).ConfigureAwait(false);
                                                selData = data;
                                            }, CreateGetSelectedDataArgs(getCodes, requiredFields), "Getting selected data").ConfigureAwait(true);
                EndLoading();

                FullSelectedData = selData;
                // Both stay in step: the re-read records are paired with the fields they were read
                // with.
                FullSelectedFields = requiredFields != null ? new ReadOnlyCollection<string>(requiredFields) : null;
            }
            else
            {
                FullSelectedData = SelectedData;
                FullSelectedFields = new ReadOnlyCollection<string>(CurrentVisibleFields);
            }

            // A null result here fails; the cancel path above returns before reaching this check.
            if (FullSelectedData == null)
            {
                throw new Exception("FullSelectedData is null");
            }
        }

        public Func<List<string>, TaskServiceArgs> CreateBrowseDataArgs;
        public Func<List<object>, List<string>, TaskServiceArgs> CreateGetSelectedDataArgs;

        #region ' ResultText '

        public string ResultText
        {
            get => _resultText;
            set => SetPropertyValue(value, ref _resultText, "ResultText");
        }

        private string _resultText;

        #endregion ' ResultText '

        public DownloadClearOptionEnum DownloadClearOption
        {
            get => _downloadClearOption;
            // The three radio-button properties all read this value, so each is announced on every
            // change.
            set
            {
                _downloadClearOption = value;
                RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get(nameof(ClearAllSelected)));
                RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get(nameof(AppendSelected)));
                RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get(nameof(AppendFromCurrentSelected)));
            }
        }

        /// <summary>
        /// Radio-button bindings: setting true selects that option, and setting false is ignored,
        /// since the newly chosen option is set by its own binding.
        /// </summary>
        public bool ClearAllSelected
        {
            set
            {
                if (value)
                    DownloadClearOption = DownloadClearOptionEnum.ClearAll;
            }
            get => DownloadClearOption == DownloadClearOptionEnum.ClearAll;
        }

        public bool AppendSelected
        {
            set
            {
                if (value)
                    DownloadClearOption = DownloadClearOptionEnum.Append;
                RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get(nameof(AppendSelected)));
            }
            get => DownloadClearOption == DownloadClearOptionEnum.Append;
        }

        public bool AppendFromCurrentSelected
        {
            set
            {
                if (value)
                    DownloadClearOption = DownloadClearOptionEnum.AppendFromCurrent;
                RaisePropertyChanged(PropertyChangedEventArgsCache.Instance.Get(nameof(AppendFromCurrentSelected)));
            }
            get => DownloadClearOption == DownloadClearOptionEnum.AppendFromCurrent;
        }

        public bool ShowStartOptions
        {
            get => _showStartOptions;
            set => SetPropertyValue(value, ref _showStartOptions, "ShowStartOptions");
        }

        public bool DontClearHeaders;

        public Func<bool> AllowAppendFromCurrent;
        public Func<bool> RecordsVisibleInSourceFunc;
        public Func<Task> SelectAllRecordsFunc;

        /// <summary>
        /// Read by CopySettingsToVM; AllowAppendFromCurrent is called each time this is read.
        /// </summary>
        public bool IsAppendFromCurrentEnabled { get => AllowAppendFromCurrent(); }

        public bool ShowGroupByArea
        {
            get => _showGroupByArea;
            set => SetPropertyValue(value, ref _showGroupByArea, "ShowGroupByArea");
        }

        private bool _showGroupByArea;

        public bool ShowBrowseContent
        {
            get => _showBrowseContent;
            set => SetPropertyValue(value, ref _showBrowseContent, "ShowBrowseContent");
        }

        public bool ShowTopBar
        {
            get => _showTopBar;
            set => SetPropertyValue(value, ref _showTopBar, "ShowTopBar");
        }

        public bool ShowColumnFilters
        {
            get => _showColumnFilters;
            set => SetPropertyValue(value, ref _showColumnFilters, "ShowColumnFilters");
        }

        #region ' Private Fields '

        private int _recordsRead;

        private int _filteredRowCount;

        private bool IsFirstFastEntryFilter = true;

        #endregion ' Private Fields '

        private bool _showBrowseContent;
        private DownloadClearOptionEnum _downloadClearOption;

        private bool _showTopBar;
        private bool _showColumnFilters;

        private bool _showStartOptions;

        #region FilteredRowCount

        public int FilteredRowCount
        {
            get => _filteredRowCount;
            set => SetPropertyValue(value, ref _filteredRowCount, "FilteredRowCount");
        }

        #endregion FilteredRowCount

        #region ' ShowDataGrids '

        /// <summary>
        /// Grids are hidden only during the first filter of a fast entry.
        /// </summary>
        public bool ShowDataGrids
        {
            get => !DoingFastEntry || !IsFirstFastEntryFilter;
        }

        #endregion ' ShowDataGrids '

        #region DoingFastEntry

        // This triggers the special treatment for fast entry where...
        /*   With a fast entry 
             you must get explicit filter
             must have just one row
             must be prefiltered*/
        private bool DoingFastEntry
        {
            // Fast entry needs both the flag and a starting filter text that is not blank.
            get => IsFastEntry && !string.IsNullOrWhiteSpace(InitialFilterValue);
        }

        #endregion DoingFastEntry

        public double TopFormPosition { get; set; }
        public double LeftFormPosition { get; set; }

        /// <summary>
        /// Pulls a stored window position back on screen. A window more than half past the bottom
        /// or right edge is moved in, so Top 900 with height 200 on a 1000-high screen becomes 800.
        /// A position of zero or less is then replaced by the given default.
        /// </summary>
        public void MoveIntoView(double height, double width, double defaultLeft, double defaultTop)
        {
            if (TopFormPosition + height / 2 > SystemParameters.VirtualScreenHeight)
                TopFormPosition = SystemParameters.VirtualScreenHeight - height;
            if (LeftFormPosition + width / 2 > SystemParameters.VirtualScreenWidth)
                LeftFormPosition = SystemParameters.VirtualScreenWidth - width;
            if (TopFormPosition <= 0)
                TopFormPosition = defaultTop;
            if (LeftFormPosition <= 0)
                LeftFormPosition = defaultLeft;
        }

        /// <summary>
        /// Writes only when debug logging is enabled, though the caller has already built the
        /// message string.
        /// </summary>
        protected void DebugAndLogMessage(string message)
        {
            if (log.IsDebugEnabled)
                log.Debug(message);
        }
    }
}
