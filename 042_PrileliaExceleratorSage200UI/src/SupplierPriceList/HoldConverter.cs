using System;
using System.Windows.Data;

namespace Prilelia.Excelerator.Sage200.UI.SupplierPriceList
{
    /// <summary>
    /// Data converter to show a bool value as Yes or No
    /// </summary>
    public class HoldConverter : IValueConverter
    {
        #region IValueConverter Members

        /// <summary>
        /// Convert bool value to yes or no
        /// </summary>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Any value Convert.ToBoolean reads as false, including null, shows "No"; every other
            // value shows "Yes".
            return System.Convert.ToBoolean(value) == false ? "No" : "Yes";
        }

        /// <summary>
        /// Convert back
        /// </summary>
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // One-way only: edits are never converted back to a bool.
            return null;
        }

        #endregion IValueConverter Members
    }
}
