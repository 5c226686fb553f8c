using System;
using System.Globalization;
using System.Windows.Data;
using C1.WPF.DataGrid;

namespace Prilelia.Excelerator.UI.UserControls
{
    /// <summary>
    /// Grid selection mode from "show multiple records for selection": several rows when true,
    /// one row otherwise.
    /// </summary>
    public class GridSelectionModeConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value is bool multiple && multiple ? DataGridSelectionMode.MultiRow : DataGridSelectionMode.SingleRow;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return value is DataGridSelectionMode mode && mode == DataGridSelectionMode.MultiRow;
        }
    }
}
