/*
 * Holds the state for a date picking dialog, an initial date and a selected date, and shows OK and
 * Cancel buttons. Each time the selected date is set, IsValid is recomputed and the OK command is
 * asked to recheck whether it can run.
 */
using System;
using System.Windows;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Excelerator.UI.Views
{
    public class DateSelectionViewModel : ValidationViewModel
    {
        #region Private properties

        private DateTime _selectedDate;

        #endregion

        #region Public properties

        public Action FocusOK { get; set; }

        private DateTime _initialDate;
        public DateTime InitialDate
        {
            get => _initialDate;
            set => SetPropertyValue(value, ref _initialDate, nameof(InitialDate));
        }

        public DateTime SelectedDate
        {
            get => _selectedDate;
            set
            {
                SetPropertyValue(value, ref _selectedDate, nameof(SelectedDate));
                // A default DateTime (01/01/0001) counts as no selection, so IsValid turns false
                // for it.
                IsValid = value != default;
                OKCommand.RaiseCanExecuteChanged();
            }
        }
        #endregion

        #region Constructors

        public DateSelectionViewModel()
        {
            Buttons = MessageBoxWindowButtons.OKCancel;
        }
        #endregion
    }
}
