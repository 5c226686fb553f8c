/*
 * Builds one designer view model that shows a workbook's named ranges as a tree, and keeps it in
 * step with the sheet as ranges are added, deleted, resized, saved and loaded. The constructor
 * wires the view model's callbacks to spreadsheet operations. CreateViewModel resets the range
 * status cache and fills the tree from the cached metadata and status data. Bulk sheet actions
 * also reset that cache and then rebuild the tree on the same view model instance, so the reset
 * must come before the rebuild for the tree to show current state. While the tree is being built,
 * a loading flag makes the add and delete callbacks return at once.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using Autofac.Events;
using Prilelia.API.Types.MetaData;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.Metadata;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Ranges;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Excelerator.UI.Views;
using Prilelia.Wpf;
using Prilelia.Wpf.ViewModels;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.UI.Helpers
{
    /// <summary>
    /// Holds a single DesignerViewModel for its lifetime, and every CreateViewModel call returns
    /// and rebuilds that same instance.
    /// </summary>
    public class DesignerViewModelFactory
    {
        private readonly string _browseComponentName;
        /// <summary>
        /// Designer settings read once from configuration. The menu toggles change this object and
        /// save it back, and it is passed to each spreadsheet add, delete, resize and load call.
        /// </summary>
        private readonly ExtendedRangeAttributesDTO _extendedAttributes;
        /// <summary>
        /// Spreadsheet IO settings. Only ValidateLengthOnLoad is changed here before the object is
        /// saved back.
        /// </summary>
        private readonly ISpreadsheetIOConfiguration _spreadSpreadsheetIOConfiguration;
        /// <summary>
        /// Source of both the metadata and the range status data. ResetRangeStatus has to be called
        /// after the sheet changes so that GetData returns the current ranges.
        /// </summary>
        private readonly IRangeGroupStatusCache _rangeGroupStatusCache;
        private ISpreadsheetAPI _spreadsheetAPI;
        /// <summary>
        /// Invoked after the browse marker is added or removed, with the negation of whether the
        /// marker is present once the change is made.
        /// </summary>
        private readonly Action<bool> _browseMarkerChangeHandler;
        private readonly IExConfiguration _exConfiguration;
        private readonly DesignerViewModel _designerDataContext;
        private readonly IEventPublisher _eventPublisher;
        private readonly string _helpPageRoot;
        /// <summary>
        /// True while SetUpTreeView fills the tree. AddRange and DeleteRange return at once while
        /// it is set, so RangeVM property changes made during loading do not act on the sheet.
        /// </summary>
        private bool _isLoading;

        /// <summary>
        /// The browse component name, sheet validator and help page root are not null-checked. The
        /// other arguments throw ArgumentNullException when null.
        /// </summary>
        public DesignerViewModelFactory(ISpreadsheetAPI spreadsheetAPI,
            IRangeGroupStatusCache rangeGroupStatusCache,
            Action<bool> browseMarkerChangeHandler,
            IExConfiguration exConfiguration,
            Func<List<ErrorMessageDTO>> sheetValidator,
            string browseComponentName, IEventPublisher eventPublisher, string helpPageRoot)
        {
            _spreadsheetAPI = spreadsheetAPI ?? throw new ArgumentNullException(nameof(spreadsheetAPI));
            _rangeGroupStatusCache = rangeGroupStatusCache ?? throw new
                ArgumentNullException(nameof(rangeGroupStatusCache));
            _browseMarkerChangeHandler =
                browseMarkerChangeHandler ?? throw new ArgumentNullException(nameof(browseMarkerChangeHandler));
            _exConfiguration = exConfiguration ?? throw new ArgumentNullException(nameof(exConfiguration));
            _browseComponentName = browseComponentName;

            // The browse flag is read from the workbook at construction. Range size editing starts
            // enabled.
            _designerDataContext = new DesignerViewModel
            {
                IsBrowseAdded = spreadsheetAPI.IsMarkerAdded(_browseComponentName),
                CanEditRangeSize = true
            };
            _eventPublisher = eventPublisher ?? throw new ArgumentNullException(nameof(eventPublisher));
            _helpPageRoot = helpPageRoot;
            _extendedAttributes = exConfiguration.GetDesignerSettings();
            _spreadSpreadsheetIOConfiguration = exConfiguration.GetSpreadsheetIOSettings();
            // This metadata is captured once and reused by the selection and row-count callbacks
            // below, while status data is read again each time.
            var rngData = _rangeGroupStatusCache.GetData();
            var exMetaData = rngData.ExcelMetaData;

            _designerDataContext.GetActiveSheetTotalRowsDelegate = spreadsheetAPI.ActiveSheetTotalRows;
            _designerDataContext.DeleteRangeFromSheetDelegate = DeleteRange;
            _designerDataContext.AddRangeToSheetDelegate = AddRange;

            // A null sheetValidator gives an empty error list instead of a failure, and any errors
            // it does return are copied into a new list.
            _designerDataContext.ExternalRangeValidationDelegate = () =>
            {
                var ret = new List<ErrorMessageDTO>();
                if (sheetValidator != null)
                {
                    ret.AddRange(sheetValidator());
                }

                return ret;
            };

            // Refreshes the status cache, then reports whether the given property now has a range
            // on the sheet.
            _designerDataContext.ResetRangeStatusDelegate = fullPropName =>
            {
                _rangeGroupStatusCache.ResetRangeStatus();

                return rangeGroupStatusCache.GetData().StatusList.Contains(fullPropName);
            };

            // Finds the field by full property name in the metadata captured at construction and
            // selects its range on the sheet. An unknown name fails inside the metadata indexer.
            _designerDataContext.SelectRangeOnSheetDelegate = fullPropName =>
            {
                var excelMetaData = exMetaData[fullPropName];
                _spreadsheetAPI.SelectRange(excelMetaData.PropertyName);
            };
            _designerDataContext.ExceptionHandlerDelegate = exception =>
            {
                _eventPublisher.Publish(new AppExceptionEvent(exception));
            };
            // Pairs the construction-time metadata with freshly read status data each time the
            // allowed row counts are requested for a range.
            _designerDataContext.AllowedNumberOfRowsToAdd = x => GetPossibleRowsToAdd(exMetaData, _rangeGroupStatusCache.GetData(), x);
        }

        /// <summary>
        /// Hands the calculation to the status data, keyed by the range view model's full property
        /// name.
        /// </summary>
        private List<int> GetPossibleRowsToAdd(ExcelMetaDataDTO exMetaData,
            RangeGroupStatusDTO rngData,
            RangeVM rangeVM)
        {
            return rngData.GetPossibleRowsToAdd(exMetaData, rangeVM.FullPropertyName);
        }

        /// <summary>
        /// Resets the status cache first so the tree reflects the workbook as it is now.
        /// </summary>
        public DesignerViewModel CreateViewModel()
        {
            if (_spreadsheetAPI != null)
            {
                _rangeGroupStatusCache.ResetRangeStatus();
                SetUpTreeView(_designerDataContext);
            }
            return _designerDataContext;
        }

        /// <summary>
        /// Builds the tree under an unnamed root in this order: ungrouped ranges, top-level group
        /// headings, nested headings, then grouped ranges placed under their heading. Property
        /// change notifications are suspended for the whole build and re-enabled at the end.
        /// </summary>
        private void SetUpTreeView(DesignerViewModel viewModel)
        {
            var rngData = _rangeGroupStatusCache.GetData();
            var exMetaData = rngData.ExcelMetaData;
            _isLoading = true;
            viewModel.SuspendPropertyChangeRaise = true;
            var rootVM = new RangeVM();
            // Maps each group heading ID to its node, with the empty key standing for the root. A
            // duplicate heading ID makes Dictionary.Add throw.
            var dGroup = new Dictionary<string, RangeVM> { { "", rootVM } };

            // loop through all non group heading ranges
            foreach (var excelMetaDataField in exMetaData.Where(x => string.IsNullOrWhiteSpace(x.ExcelData.DisplayGroup)))
            {
                // Fields with no range name get no tree node.
                if (!string.IsNullOrEmpty(excelMetaDataField.RangeName))
                {
                    var rvm = CreateRangeVMFromMetaData(exMetaData, rngData, excelMetaDataField);
                    rvm.Parent = rootVM;
                    rootVM.ChildRanges.Add(rvm);
                }
            }

            // add all group headings to view
            foreach (var grp in exMetaData.ExcelGroupHeadingsList)
            {
                // Headings without a parent group go directly under the root, after the ungrouped
                // ranges.
                if (string.IsNullOrWhiteSpace(grp.ParentGroup))
                {
                    var rvm = CreateRangeVMFromGroup(grp);
                    dGroup.Add(rvm.Name, rvm);
                    rootVM.ChildRanges.Add(rvm);
                }
            }

            // Nested headings are attached through dGroup, so each parent heading must already be
            // registered, either as a top-level heading or earlier in this list. Otherwise the
            // dictionary indexer throws KeyNotFoundException.
            foreach (var grp in exMetaData.ExcelGroupHeadingsList)
            {
                if (!string.IsNullOrEmpty(grp.ParentGroup))
                {
                    var rvm = CreateRangeVMFromGroup(grp);
                    var parentRngVm = dGroup[grp.ParentGroup];
                    rvm.Parent = parentRngVm;
                    parentRngVm.ChildRanges.Add(rvm);
                    dGroup.Add(rvm.Name, rvm);
                }
            }

            // add all ranges to correct group
            foreach (var excelMetaDataField in exMetaData.Where(x => !string.IsNullOrWhiteSpace(x.ExcelData.DisplayGroup)))
            {
                if (!string.IsNullOrEmpty(excelMetaDataField.RangeName))
                {
                    var rvm = CreateRangeVMFromMetaData(exMetaData, rngData, excelMetaDataField);
                    var parentGroup = string.IsNullOrWhiteSpace(excelMetaDataField.ExcelData.DisplayGroup)
                        ? ""
                        : excelMetaDataField.ExcelData.DisplayGroup;
                    // A range whose display group has no heading stops the whole build with an
                    // ExceleratorException.
                    if (!dGroup.ContainsKey(parentGroup))
                    {
                        //no group heading found
                        throw new ExceleratorException(
                            $"Group {parentGroup} for range {excelMetaDataField.RangeName} not found");
                    }

                    var rvmParent = dGroup[parentGroup];
                    rvm.Parent = rvmParent;
                    rvmParent.ChildRanges.Add(rvm);
                }
            }

            //final full range construct
            ConfigureMenuCommands(viewModel);
            // Menu commands and toggle states are set up again on every rebuild, reading the
            // current settings, before the menu items are added.
            viewModel.AddMenuItems();
            viewModel.InitialiseChildRanges(rootVM.ChildRanges.ToList());
            // Example: a header range of size 1 and a detail range of size 12 in the status list
            // give a default range size of 12.
            viewModel.RangeSize = GetDefaultRangeSize(exMetaData, rngData);
            _isLoading = false;
            viewModel.SuspendPropertyChangeRaise = false;
        }

        /// <summary>
        /// Returns the size of the first range on the sheet that is not header-only and spans more
        /// than one row, or 1 when none does. When several ranges qualify, status list order
        /// decides which one is used.
        /// </summary>
        private int GetDefaultRangeSize(ExcelMetaDataDTO exMetaData,
            RangeGroupStatusDTO rngData)
        {

            foreach (var rngStat in rngData.StatusList)
            {
                var excelMd = exMetaData[rngStat.PropertyName.FullName()];
                if (excelMd.ExcelData.HeaderDetailIndicator != HeadDetailInd.Header &&
                    rngStat.RangeSize > 1)
                {
                    return rngStat.RangeSize;
                }
            }

            return 1;
        }

        /// <summary>
        /// Returns the size of the first range on the sheet that cannot be a column header and is
        /// marked header or header/detail, or 1 when there is none. AddRange uses it to accept a
        /// header-capable range whose size matches the header ranges without asking.
        /// </summary>
        private int GetDefaultHeaderRangeSize(ExcelMetaDataDTO exMetaData,
            RangeGroupStatusDTO rngData)
        {

            foreach (RangeStatus rngStat in rngData.StatusList)
            {
                var excelMetaDataFile = exMetaData[rngStat.PropertyName.FullName()];
                var excelMetaData = excelMetaDataFile.ExcelData;
                if (excelMetaData.CanBeHeader == false)
                {
                    if (excelMetaData.HeaderDetailIndicator == HeadDetailInd.Header ||
                        excelMetaData.HeaderDetailIndicator == HeadDetailInd.HeaderDetail)
                    {
                        return rngStat.RangeSize;
                    }
                }
            }

            return 1;
        }

        private void ConfigureMenuCommands(DesignerViewModel viewModel)
        {
            // Raises a confirmation event whose handler fills in Result, IgnoreAllFormatting and
            // TextResize. It then resizes the detail ranges, refreshes the status cache and
            // rebuilds the tree.
            viewModel.ResizeDetailRangesDelegate = _ =>
            {
                // Fast entry is paused around the resize and restarted afterwards, even if the
                // resize throws.
                bool wasFastEntryOn = _spreadsheetAPI.CheckFastEntry;
                try
                {
                    if (wasFastEntryOn)
                    {
                        _spreadsheetAPI.StopFastEntry();
                    }

                    var e = new ResizeDetailRangeEvent($"{_helpPageRoot}/resize-detail-ranges");
                    _eventPublisher.Publish(e);
                    // A handler that leaves Result false cancels the resize and nothing on the
                    // sheet changes.
                    if (e.Result)
                    {
                        _extendedAttributes.IgnoreAllFormatting = e.IgnoreAllFormatting;
                        // TextResize is a field passed by reference, so the spreadsheet call can
                        // change the value held on the event.
                        _spreadsheetAPI.ResizeDetailRanges(ref e.TextResize, _extendedAttributes);
                        _designerDataContext.OnRangeSizeChanged();
                        // The cache reset must come before SetUpTreeView, which reads the new
                        // sizes from the cache.
                        _rangeGroupStatusCache.ResetRangeStatus();
                        SetUpTreeView(_designerDataContext);
                    }
                }
                catch (Exception exception)
                {
                    _eventPublisher.Publish(new AppExceptionEvent(exception));
                }
                finally
                {
                    if (wasFastEntryOn)
                    {
                        _spreadsheetAPI.StartFastEntry();
                    }
                }
            };
            // Writes the current range definitions to a chosen .def file. The information event is
            // published only when the dialog returns OK and the save reports success.
            viewModel.SaveRangeDefinitionsDelegate = x =>
            {
                try
                {
                    var saveFileDialog = new System.Windows.Forms.SaveFileDialog
                    {
                        Filter = "Definition (*.def) |*.def",
                        ValidateNames = true
                    };

                    if (saveFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK &&
                        _spreadsheetAPI.SaveToRangeDefinition(saveFileDialog.FileName))
                    {
                        _eventPublisher.Publish(new InformationEvent("Ranges definitions saved",
                            "https://help.prilelia.example/articles/#!sage-200-excelerator-online-help-publication/save-and-load-range-definition"));
                    }
                }
                catch (Exception exception)
                {
                    _eventPublisher.Publish(new AppExceptionEvent(exception));
                }
            };
            viewModel.LoadRangeDefinitionsDelegate = x =>
            {
                try
                {
                    // Passed to LoadRangeDefinition to ask what to do when ranges already exist.
                    // Yes gives (true, true): go on and delete existing ranges. No gives (true,
                    // false): go on and keep them. Cancel or any other answer gives (false,
                    // false).
                    Func<(bool replaceAll, bool deleteExistingRanges)> getDeleteRangesConfimation = () =>
                    {
                        var yesNoCancel = CustomMessage.ShowMessageWithHelp("Delete all the existing ranges before loading the definition?", "https://help.prilelia.example/articles/#!sage-200-excelerator-online-help-publication/save-and-load-range-definition",
                            "Ranges already exists on the spread sheet. ",
                            System.Windows.Forms.MessageBoxIcon.Question,
                            System.Windows.Forms.MessageBoxButtons.YesNoCancel,
                            System.Windows.Forms.MessageBoxDefaultButton.Button1);

                        if (yesNoCancel == System.Windows.Forms.DialogResult.Yes)
                        {
                            return (true, true);
                        }
                        else if (yesNoCancel == System.Windows.Forms.DialogResult.No)
                        {
                            return (true, false);
                        }

                        return (false, false);
                    };

                    var openFileDialog = new System.Windows.Forms.OpenFileDialog
                    {
                        Filter = "Definition (*.def) |*.def"
                    };
                    if (openFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        // Item1 reports whether the load succeeded. Item2 carries a message,
                        // published as a business error when the load failed and the message is
                        // not blank.
                        var results = _spreadsheetAPI.LoadRangeDefinition(openFileDialog.FileName, _extendedAttributes, getDeleteRangesConfimation);
                        if (results.Item1)
                        {
                            // After a successful load the cache is reset before the tree is
                            // rebuilt, and the browse marker is added if it is missing.
                            _rangeGroupStatusCache.ResetRangeStatus();
                            SetUpTreeView(viewModel);
                            AddBrowse();
                        }
                        else if (!string.IsNullOrWhiteSpace(results.Item2))
                        {
                            _eventPublisher.Publish(new BusinessErrorEvent(results.Item2));
                        }
                    }
                }
                catch (Exception exception)
                {
                    _eventPublisher.Publish(new AppExceptionEvent(exception));
                }
            };

            // Lists every name returned by GetUnusedRanges, each one preselected, in a dialog
            // whose callback deletes a chosen range from the sheet.
            viewModel.RemoveOrphanRangesDelegate = _ =>
            {
                try
                {
                    var r = new RangeNamesViewModel(rng =>
                    {
                        _spreadsheetAPI.DeleteRange(rng, null);
                    });
                    r.Ranges = new System.Collections.ObjectModel.ObservableCollection<RangeNameDTO>(_spreadsheetAPI.GetUnusedRanges().Select(rngStr => new RangeNameDTO
                    {
                        RangeName = rngStr,
                        IsSelected = true
                    }));
                    r.HelpPage = "https://help.prilelia.example/articles/#!common-topics-publication/remove-orphaned-ranges";
                    var form = new RemoveUnusedRangesFormWPF { ViewModel = r };
                    form.ShowDialog();
                }
                catch (Exception exception)
                {
                    _eventPublisher.Publish(new AppExceptionEvent(exception));
                }
            };

            // Updates the range version on the sheet and rebuilds the tree only when the
            // confirmation event's handler sets Result to true.
            viewModel.UpdateSheetRangesDelegate = _ =>
            {
                try
                {
                    var e = new DisplayConfirmationEvent("Are you sure you want to update the range names?");
                    _eventPublisher.Publish(e);
                       
                    if (e.Result)
                    {
                        _spreadsheetAPI.UpdateRangeVersion();
                        SetUpTreeView(viewModel);
                    }
                }
                catch (Exception exception)
                {
                    _eventPublisher.Publish(new AppExceptionEvent(exception));
                }
            };

            // Conversions.ToBoolean turns the menu item's IsActive value into a bool. True adds
            // the browse marker and false removes it.
            viewModel.AddBrowseDelegate = x =>
            {
                try
                {
                    if (Conversions.ToBoolean(x.IsActive))
                    {
                        AddBrowse();
                    }
                    else
                    {
                        RemoveBrowse();
                    }
                }
                catch (Exception exception)
                {
                    _eventPublisher.Publish(new AppExceptionEvent(exception));
                }
            };
            
            // Each toggle's initial checked state is read from the current settings right after
            // its callback is assigned.
            viewModel.IsAddBrowseActive = _spreadsheetAPI.IsMarkerAdded(_browseComponentName);

            // This toggle and the similar ones below set one setting from IsActive and then save
            // the whole settings object, so the choice persists beyond this session.
            viewModel.AddExcelFormatDelegate = x =>
            {
                try
                {
                    _extendedAttributes.AddCellFormat = Conversions.ToBoolean(x.IsActive);
                    _exConfiguration.SaveDesignerSettings(_extendedAttributes);
                }
                catch (Exception exception)
                {
                    _eventPublisher.Publish(new AppExceptionEvent(exception));
                }
            };

            viewModel.IsAddExcelFormatActive = _extendedAttributes.AddCellFormat;

            viewModel.ValidateLengthOnLoadDelegate = x =>
            {
                try
                {
                    // The only toggle that writes the spreadsheet IO settings instead of the
                    // designer settings.
                    _spreadSpreadsheetIOConfiguration.ValidateLengthOnLoad = Conversions.ToBoolean(x.IsActive);
                    _exConfiguration.SaveSpreadsheetIOSettings(_spreadSpreadsheetIOConfiguration);
                }
                catch (Exception exception)
                {
                    _eventPublisher.Publish(new AppExceptionEvent(exception));
                }
            };

            viewModel.IsValidateLengthOnLoadActive = _spreadSpreadsheetIOConfiguration.ValidateLengthOnLoad;

            viewModel.AddLengthValidationDelegate = x =>
            {
                try
                {
                    _extendedAttributes.AddValidation = Conversions.ToBoolean(x.IsActive);
                    _exConfiguration.SaveDesignerSettings(_extendedAttributes);
                }
                catch (Exception exception)
                {
                    _eventPublisher.Publish(new AppExceptionEvent(exception));
                }
            };

            viewModel.IsAddLengthValidationActive = _extendedAttributes.AddValidation;

            viewModel.AddColumnHeadingDelegate = x =>
            {
                try
                {
                    _extendedAttributes.AddColumnHeadings = Conversions.ToBoolean(x.IsActive);
                    _exConfiguration.SaveDesignerSettings(_extendedAttributes);
                }
                catch (Exception exception)
                {
                    _eventPublisher.Publish(new AppExceptionEvent(exception));
                }
            };

            viewModel.IsAddColumnHeadingActive = _extendedAttributes.AddColumnHeadings;

            viewModel.AddHeaderLabelsDelegate = x =>
            {
                try
                {
                    _extendedAttributes.AddHeaderLabels = Conversions.ToBoolean(x.IsActive);
                    _exConfiguration.SaveDesignerSettings(_extendedAttributes);
                }
                catch (Exception exception)
                {
                    _eventPublisher.Publish(new AppExceptionEvent(exception));
                }
            };

            viewModel.IsAddHeaderLabelsActive = _extendedAttributes.AddHeaderLabels;

            viewModel.AddTooltipsDelegate = x =>
            {
                try
                {
                    _extendedAttributes.AddToolTips = Conversions.ToBoolean(x.IsActive);
                    _exConfiguration.SaveDesignerSettings(_extendedAttributes);
                }
                catch (Exception exception)
                {
                    _eventPublisher.Publish(new AppExceptionEvent(exception));
                }
            };

            viewModel.IsAddTooltipsActive = _extendedAttributes.AddToolTips;

            // The colour form gets the current column colours. The designer settings are saved
            // only when the form closes with OK.
            viewModel.AddColourDelegate = _ =>
            {
                try
                {
                    var frmColourPallet = new Forms.frmColourPallet
                        { ColumnColours = _extendedAttributes.ColumnColours };
                    frmColourPallet.ShowDialog();
                    if (frmColourPallet.DialogResult == System.Windows.Forms.DialogResult.OK)
                    {
                        _exConfiguration.SaveDesignerSettings(_extendedAttributes)
                            ;
                    }
                }
                catch (Exception exception)
                {
                    _eventPublisher.Publish(new AppExceptionEvent(exception));
                }
            };

            viewModel.AutoShiftDelegate = x =>
            {
                try
                {
                    _extendedAttributes.AutoShiftOnRangeCreation = Conversions.ToBoolean(x.IsActive);
                    _exConfiguration.SaveDesignerSettings(_extendedAttributes);
                }
                catch (Exception exception)
                {
                    _eventPublisher.Publish(new AppExceptionEvent(exception));
                }
            };
            viewModel.IsAutoShiftActive = _extendedAttributes.AutoShiftOnRangeCreation;
        }

        /// <summary>
        /// A range is a key range when its full name equals KeyRange or appears in ExtraKeyRanges
        /// or NewExtraKeyRanges. Nulls are compared as empty strings, so a null KeyRange matches an
        /// empty or null range name.
        /// </summary>
        private bool IsKeyRange(ExcelMetaDataDTO exMetaData, string fullRangeName)
        {
            if ((exMetaData.KeyRange ?? "") == (fullRangeName ?? ""))
            {
                return true;
            }
            if (exMetaData.ExtraKeyRanges.Contains(fullRangeName))
            {
                return true;
            }

            if (exMetaData.NewExtraKeyRanges.ContainsKey(fullRangeName))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Builds a heading node from a display group. It uses the group ID as the node name so
        /// SetUpTreeView can register headings and find parents by ID.
        /// </summary>
        private RangeVM CreateRangeVMFromGroup(ExcelDisplayGroup group)
        {
            var rvm = new RangeVM();
            rvm.BeginLoading();
            var excelMetaDataField = new ExcelMetaDataField { Name = group.ID, Description = group.Description };
            excelMetaDataField.ExcelData.Tooltip = group.Tooltip;
            rvm.Description = excelMetaDataField.Description;
            rvm.IsRangeGroupHeading = true;
            rvm.Name = excelMetaDataField.Name;

            rvm.EndLoading();

            return rvm;
        }

        private RangeVM CreateRangeVMFromMetaData(ExcelMetaDataDTO exMetaData,
            RangeGroupStatusDTO rngData,
            ExcelMetaDataField excelMetaDataField,
            bool isGroupHeading = false)
        {
            var rvm = new RangeVM();
            PopulateRangeDetailsFromMetadata(exMetaData, rngData, rvm, excelMetaDataField, isGroupHeading);
            return rvm;
        }

        /// <summary>
        /// Copies one metadata field into a RangeVM between BeginLoading and EndLoading. The sheet
        /// address and size are filled in only when the status data shows the property on the
        /// sheet.
        /// </summary>
        private void PopulateRangeDetailsFromMetadata(ExcelMetaDataDTO exMetaData,
            RangeGroupStatusDTO rngData, RangeVM rvm, ExcelMetaDataField excelMetaDataField, bool isGroupHeading = false)
        {
            rvm.BeginLoading();
            // Uses the Excel description, or the field's own one when that is blank.
            rvm.Description = string.IsNullOrWhiteSpace(excelMetaDataField.ExcelData.Description)
                ? excelMetaDataField.Description
                : excelMetaDataField.ExcelData.Description;
            rvm.IsOnSheet = rngData.PropertyExists(excelMetaDataField.PropertyName);
            if (rvm.IsOnSheet)
            {
                rvm.RefersTo = rngData.StatusList[excelMetaDataField.PropertyName.FullName()].RefersTo;
                rvm.SizeOnSheet = rngData.StatusList[excelMetaDataField.PropertyName.FullName()].RangeSize;
            }

            // FullPropertyName holds the range name, which the add, delete, select and row-count
            // callbacks later use as the metadata lookup key.
            rvm.FullPropertyName = excelMetaDataField.RangeName;
            rvm.IsDownloadOnly = excelMetaDataField.ExcelData.SpecialProperties == ExcelSpecialProperties.IsDownloadOnly;
            rvm.IsMirrorDownloadOnly = excelMetaDataField.IsMirroredDownloadOnlyRange;
            rvm.IsSublist = excelMetaDataField.IsSublist;
            rvm.DataType = DataTypeDesc(excelMetaDataField.PropertyType);
            rvm.DataLength = excelMetaDataField.DataLength;
            // Maps the metadata indicator to the view model's enum. None or any other value leaves
            // the RangeVM's existing value in place.
            rvm.HeaderDetailIndicator = excelMetaDataField.ExcelData.HeaderDetailIndicator switch
            {
                HeadDetailInd.Header => EnumHeadDetailInd.HeaderOnly,
                HeadDetailInd.Detail => EnumHeadDetailInd.DetailOnly,
                HeadDetailInd.HeaderDetail => EnumHeadDetailInd.HeaderDetail,
                _ => rvm.HeaderDetailIndicator
            };
            rvm.Name = excelMetaDataField.Name;
            rvm.CanBeHeader = excelMetaDataField.ExcelData.CanBeHeader;
            rvm.Mandatory = excelMetaDataField.IsMandatory;
            // Key range membership is checked by the property's full name, not by the range name
            // stored above.
            rvm.IsKeyRange = IsKeyRange(exMetaData, excelMetaDataField.PropertyName.FullName());
            rvm.BasicToolTip = excelMetaDataField.ExcelData.Tooltip;
            rvm.EndLoading();
        }

        /// <summary>
        /// Returns a label for the indicator, using "Detail" for any value not listed.
        /// </summary>
        private string HeadDetailDesc(HeadDetailInd headDetailInd)
        {
            switch (headDetailInd)
            {
                case HeadDetailInd.Header:
                    return "Header";
                case HeadDetailInd.Detail:
                    return "Detail";
                case HeadDetailInd.HeaderDetail:
                    return "Header/Detail";
            }

            return "Detail";
        }

        /// <summary>
        /// Returns a display name for the property type, using "String" for any type not listed.
        /// </summary>
        private string DataTypeDesc(PropertyType dataType)
        {
            switch (dataType)
            {
                case PropertyType.String:
                    return "String";
                case PropertyType.Double:
                    return "Double";
                case PropertyType.Date:
                    return "Date";
                case PropertyType.Integer:
                    return "Integer";
                case PropertyType.Decimal:
                    return "Decimal";
            }

            return "String";
        }

        /// <summary>
        /// Adds the marker only when it is missing, so repeated calls change nothing and do not
        /// notify the handler again.
        /// </summary>
        private void AddBrowse()
        {
            if (!_spreadsheetAPI.IsMarkerAdded(_browseComponentName))
            {
                _spreadsheetAPI.AddMarkerToWorkbook(_browseComponentName);
                _browseMarkerChangeHandler?.Invoke(
                    !_spreadsheetAPI.IsMarkerAdded(_browseComponentName));
            }
        }

        /// <summary>
        /// Removes the marker only when it is present, and notifies the handler only in that case.
        /// </summary>
        private void RemoveBrowse()
        {
            if (_spreadsheetAPI.IsMarkerAdded(_browseComponentName))
            {
                _spreadsheetAPI.DeleteMarkerFromWorkbook(_browseComponentName);
                _browseMarkerChangeHandler?.Invoke(
                    !_spreadsheetAPI.IsMarkerAdded(_browseComponentName));
            }
        }

        /// <summary>
        /// Adds the field behind rangeVM to the sheet at the current selection with rowsToAdd rows.
        /// It first checks the count and asks the user to confirm when the count differs from the
        /// size of similar ranges already on the sheet. Declining the prompt clears the node's
        /// IsOnSheet flag.
        /// </summary>
        private void AddRange(RangeVM rangeVM, int rowsToAdd)
        {
            var rngData = _rangeGroupStatusCache.GetData();
            var exMetaData = rngData.ExcelMetaData;
            var excelMetaDataField = exMetaData[rangeVM.FullPropertyName];
            try
            {
                // Set while the tree is being built, when IsOnSheet changes must not add ranges to
                // the sheet.
                if (_isLoading) return;

                // Header-only ranges always get exactly one row, whatever count was requested.
                if (excelMetaDataField.ExcelData.HeaderDetailIndicator == HeadDetailInd.Header)
                {
                    rowsToAdd = 1;
                }

                // Rejects negative counts and counts larger than the active sheet's total rows.
                if (rowsToAdd > _spreadsheetAPI.ActiveSheetTotalRows() || rowsToAdd < 0)
                {
                    CustomMessage.ShowMessage("Invalid 'Rows to Add' " + rowsToAdd,
                        "Error...", System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxButtons.OK,
                        System.Windows.Forms.MessageBoxDefaultButton.Button1);
                    return;
                }

                // Example: adding a detail range with 10 rows when a detail range of the same DTO
                // type already has 5 rows gives 5 here, so the mismatch prompt shows 10 against 5.
                long checkRangeSize = GetRangeSizeToAdd(exMetaData, rngData, excelMetaDataField, rowsToAdd);

                // check if range size will mismatch on save if column header
                if (excelMetaDataField.ExcelData.CanBeHeader)
                {
                    // Header-capable ranges prompt only when neither value is 1, the field is not
                    // a sublist, and the count differs from both the header default size and the
                    // similar size.
                    if (rowsToAdd != 1 && checkRangeSize != 1 &&
                        rowsToAdd != GetDefaultHeaderRangeSize(exMetaData, rngData) &&
                        rowsToAdd != checkRangeSize &&
                        excelMetaDataField.IsSublist == false)
                    {
                        if (CustomMessage.ShowMessage(
                                "Range size " + rowsToAdd + " does not match with similar range size " +
                                checkRangeSize + "." + Environment.NewLine +
                                "Do you want to continue?", "Miss match range size...",
                                System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxButtons.YesNo,
                                System.Windows.Forms.MessageBoxDefaultButton.Button1) == System.Windows.Forms.DialogResult.No)
                        {
                            rangeVM.IsOnSheet = false;
                            return;
                        }
                    }
                }

                else if (excelMetaDataField.ExcelData.HeaderDetailIndicator != HeadDetailInd.Header &&
                         excelMetaDataField.IsSublist == false &&
                         rowsToAdd != checkRangeSize &&
                         checkRangeSize != -1)
                {
                    // Ranges that are neither header-only nor sublists prompt whenever the count
                    // differs from the similar size.
                    if (CustomMessage.ShowMessage(
                            "Range size " + rowsToAdd + " does not match with similar range size " + checkRangeSize +
                            "." + Environment.NewLine + "Do you want to continue?",
                            "Miss match range size...",
                            System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxButtons.YesNo,
                            System.Windows.Forms.MessageBoxDefaultButton.Button1) == System.Windows.Forms.DialogResult.No)
                    {
                        rangeVM.IsOnSheet = false;
                        return;
                    }
                }

                RangeDetailsDTO rangeDetailsDTO = null;

                // Without a selection nothing is added and the user is alerted instead.
                if (_spreadsheetAPI.IsRangeSelected())
                {
                    rangeDetailsDTO =
                        _spreadsheetAPI.AddSelectedRangeToSpreadsheet(excelMetaDataField, rowsToAdd, _extendedAttributes);
                    rangeVM.SizeOnSheet = rowsToAdd;
                    rangeVM.RefersTo = rangeDetailsDTO.Address;
                }
                else
                {
                    _eventPublisher.Publish(new AlertEvent("Please select a range on the spreadsheet first"));
                    return;
                }

                if (_extendedAttributes.AutoShiftOnRangeCreation)
                {
                    _spreadsheetAPI.FocusToNextCell(rangeDetailsDTO);
                }

                // The first successful add sets the designer's range size while it is still below
                // 1.
                if (_designerDataContext.RangeSize < 1)
                {
                    _designerDataContext.RangeSize = rowsToAdd;
                }
            }
            catch (Exception ex)
            {
                // On failure, re-reads the sheet status and clears IsOnSheet only when the range
                // was not created, so the tree matches the sheet.
                _rangeGroupStatusCache.ResetRangeStatus();
                rngData = _rangeGroupStatusCache.GetData();

                if (!rngData.StatusList.Contains(excelMetaDataField.PropertyName.FullName()))
                {
                    rangeVM.IsOnSheet = false;
                }

                _eventPublisher.Publish(new AppExceptionEvent(ex));
            }
        }

        /// <summary>
        /// Works out the size that similar ranges on the sheet already have. It starts from the
        /// requested count and returns that count unchanged when nothing comparable is found.
        /// Example for a detail range asking for 3 rows: a same-type range of size 5 gives 5, then
        /// a non-sublist header/detail range that cannot be a header, with size 8, gives 8.
        /// </summary>
        private long GetRangeSizeToAdd(ExcelMetaDataDTO exMetaData,
            RangeGroupStatusDTO rngData, ExcelMetaDataField excelMd, int checkRangeSize)
        {
            var rangeSizeOfSameType = GetRangeSizeOfSameType(exMetaData, rngData, excelMd.PropertyName.DTOType);
            // A header/detail range asking for more than one row, with no same-type range on the
            // sheet, takes the size of the first plain detail range: one that cannot be a header
            // and is not a sublist.
            if (excelMd.ExcelData.HeaderDetailIndicator == HeadDetailInd.HeaderDetail && checkRangeSize > 1 &&
                rangeSizeOfSameType == -1)
            {
                // find detail size
                foreach (var rngStat in rngData.StatusList)
                {
                    var excelFld = exMetaData[rngStat.PropertyName.FullName()];
                    if (excelFld.ExcelData.HeaderDetailIndicator == HeadDetailInd.Detail
                        && excelFld.ExcelData.CanBeHeader == false
                        && excelFld.IsSublist == false)
                    {
                        checkRangeSize = rngStat.RangeSize;
                        break;
                    }
                }
            }
            else if (excelMd.ExcelData.HeaderDetailIndicator == HeadDetailInd.Detail)
            {
                if (rangeSizeOfSameType != -1)
                {
                    checkRangeSize = rangeSizeOfSameType;
                }

                foreach (var rngStat in rngData.StatusList)
                {
                    var excelFld = exMetaData[rngStat.PropertyName.FullName()].ExcelData;
                    if (excelFld.HeaderDetailIndicator == HeadDetailInd.HeaderDetail
                        && excelFld.CanBeHeader == false
                        && exMetaData[rngStat.PropertyName.FullName()].IsSublist == false)
                    {
                        if (rngStat.RangeSize > 1 && rngStat.RangeSize != checkRangeSize)
                        {
                            checkRangeSize = rngStat.RangeSize;
                        }

                        // Only the first qualifying header/detail range is looked at, whether or
                        // not it changed the result.
                        break;
                    }
                }
            }
            else
            {
                if (rangeSizeOfSameType != -1)
                {
                    checkRangeSize = rangeSizeOfSameType;
                }
            }

            return checkRangeSize;

        }

        /// <summary>
        /// Returns the size of the first range on the sheet whose base DTO type matches, that
        /// cannot be a header and whose indicator is not None, or -1 when there is none. Null types
        /// are compared as empty strings.
        /// </summary>
        private int GetRangeSizeOfSameType(ExcelMetaDataDTO exMetaData,
            RangeGroupStatusDTO rngData, string dtoType)
        {
            var ret = -1;
            foreach (var rngStat in rngData.StatusList)
            {
                var excelMd = exMetaData[rngStat.PropertyName.FullName()];
                if ((excelMd.BaseDTOType ?? "") == (dtoType ?? "") &&
                    excelMd.ExcelData.CanBeHeader == false &&
                    excelMd.ExcelData.HeaderDetailIndicator != HeadDetailInd.None
                    )
                {
                    return rngStat.RangeSize;
                }
            }

            return ret;
        }

        /// <summary>
        /// Does nothing while the tree is loading. Otherwise it resolves the property name from the
        /// metadata, deletes that range from the sheet and resets the status cache so later lookups
        /// see it gone.
        /// </summary>
        private void DeleteRange(RangeVM rangeVM)
        {
            if (_isLoading) return;
            var rngData = _rangeGroupStatusCache.GetData();
            var propertyName = rngData.ExcelMetaData[rangeVM.FullPropertyName].PropertyName;
            // The property name is passed by reference, so the call can replace the local value.
            _spreadsheetAPI.DeleteRangeFromSpreadsheet(ref propertyName, _extendedAttributes);
            _rangeGroupStatusCache.ResetRangeStatus();
        }
    }
}
