/*
 * Lists discontinued range names found on a worksheet and lets the user delete the ticked ones.
 * The first read of Ranges turns each entry of the status DTO's DiscontinuedPropertiesFound into a
 * selectable row. DeleteCommand passes the ticked names to the spreadsheet API, removes the same
 * names from the DTO's list and rebuilds the rows from what is left, so the DTO and the rows stay
 * in step. IsEnabled and ShowMessage are always opposite, both derived from the row count. The
 * control's button closes the Windows Forms form that hosts this WPF content.
 */
namespace Prilelia.Excelerator.UI.UserControls
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using System.Windows.Documents;
    using System.Windows.Interop;
    using System.Windows.Input;
    using System.Windows.Media;
    using Prilelia.Excelerator.Types.Ranges;
    using Prilelia.Wpf;
    using Prilelia.Wpf.Models;
    using Prilelia.Excelerator.UI.ViewModels;
    using System.Windows.Forms;
    using Prilelia.Excelerator.Types.Enums;

    /// <summary>
    /// Interaction logic for DiscontinuedRangesFound.xaml
    /// </summary>
    public partial class DiscontinuedRangesFound : System.Windows.Controls.UserControl
    {
        public List<string> RangesToDelete
        {
            get;
            set;
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            // Goes from the clicked WPF element to the Win32 window it is drawn in, then to the
            // Windows Forms control owning that handle, so that control's form can be closed.
            var source = (HwndSource)PresentationSource.FromVisual((Visual)(sender));
            var ctrl = System.Windows.Forms.Control.FromChildHandle(source.Handle);
            ctrl.FindForm().Close();
        }
    }

    public class DiscontinuedRangeNamesViewModel : BaseViewModel
    {
        #region variables
        private Types.Ranges.RangeGroupStatusDTO _rangeGroupStatus;
        private Types.Interfaces.ISpreadsheetAPI _spreadSheetAPI;
        /// <summary>
        /// Null until Ranges is first read; both null and an empty list count as nothing found.
        /// </summary>
        private List<DiscontinuedPropertyView> _ranges;
        private ICommand _deleteCommand;
        #endregion

        #region Properties

        /// <summary>
        /// Sets the Buttons as Enabled if there are ranges found
        /// </summary>
        public bool IsEnabled
        {
            get
            {
                return (this._ranges != null) && (this._ranges.Count > 0);
            }
        }

        /// <summary>
        /// Whether a message should be displayed 
        /// </summary>
        public bool ShowMessage
        {
            get
            {
                return (this._ranges == null) || ((this._ranges.Count == 0));
            }
        }
        #endregion

        #region Constructor
        /// <summary>
        ///  Assigns and generates the DiscontinuedRangesViewModel.
        /// </summary>
        /// <param name="rangeGroupStatus"></param>
        /// <param name="spreadSheetAPI"></param>
        public DiscontinuedRangeNamesViewModel(Types.Ranges.RangeGroupStatusDTO rangeGroupStatus, Types.Interfaces.ISpreadsheetAPI spreadSheetAPI)
        {
            this._rangeGroupStatus = rangeGroupStatus;
            this._spreadSheetAPI = spreadSheetAPI;
        }
        #endregion

        #region Binding
        /// <summary>
        /// Uses the rangeGroupStatus is constructed in the constructor and binds its data to UserInterface
        /// </summary>
        private void BindRanges()
        {
            if (this._ranges != null)
            {
                // The old rows are cleared and announced before the new list replaces them, so
                // bound views drop the stale rows; a new list object is assigned afterwards rather
                // than the old one being refilled.
                this._ranges.Clear();
                this.OnPropertyChanged("Ranges");
                this.OnPropertyChanged("ReplacedWith");
            }

            // Every entry starts ticked, so running Delete straight away removes all of them.
            this._ranges = this._rangeGroupStatus.DiscontinuedPropertiesFound.Select(r => new DiscontinuedPropertyView() { RangeName = r.PropertyName, ReplacedWith = r.ReplaceWith, Notes = r.Notes ,IsSelected = true}).ToList();
            this.OnPropertyChanged("Ranges");
            this.OnPropertyChanged("ReplacedWith");
            // The row count may have changed, so the two derived flags are announced again.
            this.OnPropertyChanged("IsEnabled");
            this.OnPropertyChanged("ShowMessage");
        }
        #endregion

        #region Getters & Setters
        /// <summary>
        ///  Gets the Heading Text
        /// </summary>
        public string HeadingText
        {
            get
            {
                return "The following discontinued ranges were found on the worksheet.  If they have been replaced with an alternative range it is shown.  You should delete the discontinued ranges and replace with the new range if there is one." + Environment.NewLine + "Prilelia apologises for the inconvenience";
            }
        }

        /// <summary>
        /// Contains a list of Ranges
        /// </summary>
        public List<DiscontinuedPropertyView> Ranges
        {
            get
            {
                // The rows are built on first read; later reads return the same list until the
                // delete command rebuilds it.
                if (this._ranges == null)
                {
                    this.BindRanges();
                }

                return this._ranges;
            }
            set
            {
                // A list assigned here is not taken from the DTO, and IsEnabled and ShowMessage
                // are not announced again.
                _ranges = value;
                this.OnPropertyChanged("Ranges");
            }
        }

        #endregion

        #region Command
        /// <summary>
        /// Inherits of ICommand and implements bilateral interaction with the buttons in the user control.
        /// </summary>
        public ICommand DeleteCommand
        {
            get
            {
                // The command is created on first access and cached for later reads.
                return this._deleteCommand ?? (this._deleteCommand = new RelayCommand(_ =>
                {
                    // Only ticked rows count: rows A (ticked), B (unticked) and C (ticked) give
                    // [A, C].
                    var keysOnly = this._ranges.Where(x=>x.IsSelected).Select(x => x.RangeName).ToList();
                    _spreadSheetAPI.DeleteRanges(keysOnly);

                    // Names are removed from the DTO before rebuilding, so in the example above
                    // the rebuilt list holds only B.
                    _rangeGroupStatus.DiscontinuedPropertiesFound.RemoveAll(x => keysOnly.Contains(x.PropertyName));
                    this.BindRanges();
                    // The prompt appears after every run, even when no row was ticked and
                    // DeleteRanges received an empty list.
                    CustomMessage.ShowMessage("Save the workbook to not see this message again.", "Save workbook", MessageBoxIcon.Asterisk);
                }));
            }
        }
        #endregion
    }

    /// <summary>
    /// A class defining a discontinued range shown in the list
    /// </summary>
    public class DiscontinuedPropertyView: RangeNameDTO
    {
        #region fields

        /// <summary>
        /// Backing fields for the two extra columns; each setter raises a change notification, so
        /// edits made after binding show in the list.
        /// </summary>
        private string _replacedWith;
        private string _notes;
        #endregion

        #region PropertiesAndAttributes
        /// <summary>
        ///  A binding Property for Replaced with
        /// </summary>
        public string ReplacedWith
        {
            get
            {
                return this._replacedWith;
            }

            set
            {
                this._replacedWith = value;
                this.OnPropertyChanged("ReplacedWith");
            }
        }

        /// <summary>
        /// A binding Property for Notes
        /// </summary>
        public string Notes
        {
            get
            {
                return this._notes;
            }

            set
            {
                this._notes = value;
                this.OnPropertyChanged("Notes");
            }
        }

        #endregion
    }
}
