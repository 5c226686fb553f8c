/*
 * Holds the range designer's state and is the root of its range tree, while every action on the
 * workbook goes through delegates assigned from outside. AddMenuItems turns the menu delegates and
 * Is...Active flags into sixteen MenuOptionVM entries, each of the two headings followed by its
 * items, and it captures the values they have at that moment. InitialiseChildRanges replaces the
 * tree and hooks RangePropertyChanged to every range in it at any depth. That handler turns each
 * IsOnSheet change into an add at RangeSize rows or a delete, unless SuspendPropertyChangeRaise is
 * set, and passes any exception to ExceptionHandlerDelegate.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using Prilelia.DTO.Base;
using Prilelia.Wpf.Models;

namespace Prilelia.Excelerator.UI.ViewModels
{
    /// <summary>
    /// The range designer: the tree of the module's ranges, the size of ranges to add, and the
    /// Tools and Options menu. DesignerViewModelFactory fills in the delegates that act on the
    /// sheet. Ticking or clearing a range in the tree adds it to or deletes it from the sheet.
    /// </summary>
    public class DesignerViewModel : BaseViewModel, IChildRanges
    {
        /// <summary>
        /// Title of the first menu heading; the second heading's title is written inline.
        /// </summary>
        private const string MenuTools = "Tools";
        private int _rangeSize;
        private bool _isBrowseAdded;
        private bool _canEditRangeSize;

        /// <summary>
        /// InitialiseChildRanges replaces this collection as a whole and raises a change for it, so
        /// bindings move to the new collection.
        /// </summary>
        public ObservableCollection<RangeVM> ChildRanges { get; private set; } = new ObservableCollection<RangeVM>();

        /// <summary>
        /// The designer is the root of the tree, so it has no parent; InitialiseChildRanges makes
        /// it the parent of the top-level ranges.
        /// </summary>
        public IChildRanges Parent => null;

        /// <summary>
        /// Only AddMenuItems fills this list, and it is a plain list, so rebuilding it raises no
        /// change notification.
        /// </summary>
        public List<MenuOptionVM> Options { get; } = new List<MenuOptionVM>();

        /// <summary>
        /// While set, range changes in the tree don't act on the sheet.
        /// </summary>
        public bool SuspendPropertyChangeRaise { get; set; }

        public int RangeSize
        {
            get => _rangeSize;
            set => SetPropertyValue(value, ref _rangeSize);
        }

        public bool IsBrowseAdded
        {
            get => _isBrowseAdded;
            set => SetPropertyValue(value, ref _isBrowseAdded);
        }

        public bool CanEditRangeSize
        {
            get => _canEditRangeSize;
            set => SetPropertyValue(value, ref _canEditRangeSize);
        }

        /// <summary>
        /// Any of these may be null; the handler below skips a null add, delete or exception
        /// delegate through its null-conditional calls.
        /// </summary>
        public Func<int> GetActiveSheetTotalRowsDelegate { get; set; }
        public Action<RangeVM, int> AddRangeToSheetDelegate { get; set; }
        public Action<RangeVM> DeleteRangeFromSheetDelegate { get; set; }
        public Func<List<ErrorMessageDTO>> ExternalRangeValidationDelegate { get; set; }
        public Func<string, bool> ResetRangeStatusDelegate { get; set; }
        public Action<string> SelectRangeOnSheetDelegate { get; set; }
        public Action<Exception> ExceptionHandlerDelegate { get; set; }
        public Func<RangeVM, List<int>> AllowedNumberOfRowsToAdd { get; set; }

        /// <summary>
        /// Each menu delegate and Is...Active flag is copied into its MenuOptionVM when
        /// AddMenuItems runs, so a value set later has no effect until the menu is rebuilt.
        /// </summary>
        public Action<MenuOptionVM> ResizeDetailRangesDelegate { get; set; }
        public Action<MenuOptionVM> SaveRangeDefinitionsDelegate { get; set; }
        public Action<MenuOptionVM> LoadRangeDefinitionsDelegate { get; set; }
        public Action<MenuOptionVM> RemoveOrphanRangesDelegate { get; set; }
        public Action<MenuOptionVM> UpdateSheetRangesDelegate { get; set; }
        public Action<MenuOptionVM> AddBrowseDelegate { get; set; }
        public bool IsAddBrowseActive { get; set; }
        public Action<MenuOptionVM> AddExcelFormatDelegate { get; set; }
        public bool IsAddExcelFormatActive { get; set; }
        public Action<MenuOptionVM> ValidateLengthOnLoadDelegate { get; set; }
        public bool IsValidateLengthOnLoadActive { get; set; }
        public Action<MenuOptionVM> AddLengthValidationDelegate { get; set; }
        public bool IsAddLengthValidationActive { get; set; }
        public Action<MenuOptionVM> AddColumnHeadingDelegate { get; set; }
        public bool IsAddColumnHeadingActive { get; set; }
        public Action<MenuOptionVM> AddHeaderLabelsDelegate { get; set; }
        public bool IsAddHeaderLabelsActive { get; set; }
        public Action<MenuOptionVM> AddTooltipsDelegate { get; set; }
        public bool IsAddTooltipsActive { get; set; }
        public Action<MenuOptionVM> AddColourDelegate { get; set; }
        public Action<MenuOptionVM> AutoShiftDelegate { get; set; }
        public bool IsAutoShiftActive { get; set; }

        /// <summary>
        /// Rebuilds the menu from the delegates and flags set so far.
        /// </summary>
        public void AddMenuItems()
        {
            // Clearing first keeps a repeated call from appending a second copy of the menu.
            Options.Clear();
            // Headings carry no action, no check box and no tooltip; each item follows its heading
            // in list order.
            CreateMenuItem(true, MenuTools, false, null, false, null);
            CreateMenuItem(false, "Resize Detail Ranges", false, ResizeDetailRangesDelegate, false, "Change all the sizes of the detail ranges already added to the spreadsheet");
            CreateMenuItem(false, "Save Range Definition", false, SaveRangeDefinitionsDelegate, false, "Save where ranges have been added to the spreadsheet so that they can be applied to another spreadsheet");
            CreateMenuItem(false, "Load Range Definition", false, LoadRangeDefinitionsDelegate, false, "Load a saved range definition and apply it to this spreadsheet");
            CreateMenuItem(false, "Remove Orphan Ranges", false, RemoveOrphanRangesDelegate, false, "Remove range definitions that are no longer valid");
            CreateMenuItem(false, "Update Sheet Ranges", false, UpdateSheetRangesDelegate, false, "Update old range names to the latest version");
            CreateMenuItem(true, "Options", false, null, false, null);
            // From here on, each entry with a check box starts with the state of its matching
            // Is...Active flag.
            CreateMenuItem(false, "Add Browse", true, AddBrowseDelegate, IsAddBrowseActive, "Add a browse marker for this module to this workbook");
            CreateMenuItem(false, "Add Excel Format To Range", true, AddExcelFormatDelegate, IsAddExcelFormatActive, "Format ranges added to the spreadsheet using the defined format");
            CreateMenuItem(false, "Validate Length On Load", true, ValidateLengthOnLoadDelegate, IsValidateLengthOnLoadActive, "Validate Length for text type ranges on reading from sheet.");
            CreateMenuItem(false, "Add Length Validation", true, AddLengthValidationDelegate, IsAddLengthValidationActive, "Add Excel length validation for text type ranges");
            CreateMenuItem(false, "Add Column Heading", true, AddColumnHeadingDelegate, IsAddColumnHeadingActive, "Automatically add a label at the top of column ranges (those with multiple rows)");
            CreateMenuItem(false, "Add Header Labels", true, AddHeaderLabelsDelegate, IsAddHeaderLabelsActive, "Automatically add a label to the left of single cell ranges");
            CreateMenuItem(false, "Add Tool Tips", true, AddTooltipsDelegate, IsAddTooltipsActive, "Add tooltip text to be displayed when a cell in an added range is selected");
            // Add Colour is the one Options entry with neither a check box nor an active flag.
            CreateMenuItem(false, "Add Colour", false, AddColourDelegate, false, "Add colour to ranges when they are entered");
            CreateMenuItem(false, "Auto shift", true, AutoShiftDelegate, IsAutoShiftActive, "Automatically select the next column to the right after adding a range (or below if creating header ranges)");
        }

        private void CreateMenuItem(bool isHeader, string title, bool showCheckBox, Action<MenuOptionVM> action, bool isActive, string tooltipText)
        {
            // Blank or whitespace tooltip text is stored as null rather than as empty text, which
            // is how headings end up with no tooltip.
            Options.Add(new MenuOptionVM
            {
                IsHeader = isHeader,
                Title = title,
                ShowCheckBox = showCheckBox,
                OnSelected = action,
                IsActive = isActive,
                TooltipText = string.IsNullOrWhiteSpace(tooltipText) ? null : tooltipText
            });
        }

        /// <summary>
        /// Shows the tree built from the sheet's metadata and watches each range in it, so ticking
        /// one adds it to the sheet at RangeSize rows and clearing it deletes it.
        /// </summary>
        public void InitialiseChildRanges(List<RangeVM> childRanges)
        {
            // The tree copies the list it is given, so later changes to that list do not reach the
            // tree.
            ChildRanges = new ObservableCollection<RangeVM>(childRanges);
            foreach (var range in childRanges)
            {
                // Only top-level ranges get the designer as their parent; nested ranges keep the
                // Parent they already have.
                range.Parent = this;
                // Watching is recursive, so a tick at any depth reaches RangePropertyChanged.
                WatchRange(range);
            }
            // This is raised only after every range is hooked, so a view that binds to the new
            // tree finds it fully wired.
            OnPropertyChanged(nameof(ChildRanges));
        }

        private void WatchRange(RangeVM range)
        {
            // Removing before adding means a range that is watched twice still fires its add or
            // delete once per tick, for example after a second InitialiseChildRanges with the same
            // objects.
            range.PropertyChanged -= RangePropertyChanged;
            range.PropertyChanged += RangePropertyChanged;
            // Only the children present now are hooked; a range added to ChildRanges later gets no
            // handler.
            foreach (var child in range.ChildRanges)
            {
                WatchRange(child);
            }
        }

        private void RangePropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // While the flag is set, IsOnSheet can be changed in bulk without touching the sheet;
            // changes to any other property are always ignored.
            if (SuspendPropertyChangeRaise || e.PropertyName != nameof(RangeVM.IsOnSheet))
            {
                return;
            }
            // The sender is a RangeVM because WatchRange is the only place that subscribes this
            // handler.
            var range = (RangeVM)sender;
            try
            {
                // The new value picks the action: true adds the range at the current RangeSize, so
                // with RangeSize 10 a tick asks for 10 rows, and false deletes the range.
                if (range.IsOnSheet)
                {
                    AddRangeToSheetDelegate?.Invoke(range, RangeSize);
                }
                else
                {
                    DeleteRangeFromSheetDelegate?.Invoke(range);
                }
            }
            catch (Exception ex)
            {
                // The failure does not reset IsOnSheet; if no handler is set, the exception goes
                // no further.
                ExceptionHandlerDelegate?.Invoke(ex);
            }
        }

        /// <summary>
        /// Raises a RangeSize change without altering the value, so bindings read the current size
        /// again.
        /// </summary>
        public void OnRangeSizeChanged()
        {
            OnPropertyChanged(nameof(RangeSize));
        }
    }
}
