/*
 * Converts between a boolean-like binding value and the grid's selection mode, so a true flag
 * gives multi-row selection and false gives single-row.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using C1.WPF.DataGrid;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.Sage200.UI.Converters
{
    public class SelectionModeConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Conversions.ToBoolean also accepts strings such as "True" and numbers, where any
            // nonzero value counts as true.
            return Conversions.ToBoolean(value) ? DataGridSelectionMode.MultiRow : DataGridSelectionMode.SingleRow;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Only MultiRow converts back to true.
            return (DataGridSelectionMode) value == DataGridSelectionMode.MultiRow;
        }
    }
}
