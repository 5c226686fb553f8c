/*
 * A dialog lists range names with a selection flag each. Its OK command passes every selected name
 * to the delete callback given at construction. It then replaces Ranges with the unselected rest
 * and raises change notifications, so the list, IsEnabled and ShowMessage refresh together.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows;
using Prilelia.Wpf;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.Async;
using C1.WPF.DataGrid;
using Point = System.Windows.Point;
using System.Windows.Controls;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.ViewModels;
using Prilelia.Wpf.Models;

namespace Prilelia.Excelerator.UI.ViewModels
{
    public class RangeNamesViewModel : PrileliaButtonFormViewModel
    {
        public RangeNamesViewModel(Action<string> deleteRange)
        {
            // Rejected here because the OK command calls the callback once per selected range.
            _deleteRange = deleteRange ?? throw new ArgumentNullException("deleteRange");

            OKButtonCaption = "Delete Selected";
            CancelButtonCaption = "Close";
            OKCommand = new RelayCommand(_ =>
            {
                // Ranges must be set before OK runs. The list is snapshotted first so callbacks
                // run over a fixed set before any removal.
                var rngToDel = Ranges.ToList();
                foreach (var rng in rngToDel.Where(x => x.IsSelected == true))
                {

                    _deleteRange(rng.RangeName);
                }
                // For example, with three ranges and two selected, the callback runs twice and one
                // range remains.
                rngToDel.RemoveAll(rng => rng.IsSelected == true);
                // A new collection replaces the old one. Ranges is a plain auto-property, so the
                // change is announced by hand on the next line.
                Ranges = new ObservableCollection<RangeNameDTO>(rngToDel);
                RaiseOnPropertyChanged(nameof(Ranges));
                RaiseOnPropertyChanged(nameof(IsEnabled));
                RaiseOnPropertyChanged(nameof(ShowMessage));
            }, _ => true);
            Caption = "Orphaned Ranges";

        }
        /// <summary>
        /// True exactly when ShowMessage is false.
        /// </summary>
        public bool IsEnabled
        {
            get
            {
                return (Ranges != null && Ranges.Count > 0);

            }
        }

        public bool ShowMessage
        {
            get
            {
                return (Ranges == null || Ranges.Count == 0);
            }
        }


        public ObservableCollection<RangeNameDTO> Ranges { get; set; }

        private Action<string> _deleteRange;
    }


    public class RangeNameDTO : BaseViewModel
    {
        public string RangeName
        {
            get
            {
                return _rangeName;
            }
            set
            {
                SetPropertyValue (value, ref _rangeName);
            }
        }


        public bool IsSelected
        {
            get
            {
                return _isSelected;
            }
            set
            {
                SetPropertyValue(value, ref _isSelected);
            }
        }

        private string _rangeName;
        private bool _isSelected;
    }
}
