/*
 * Converts a message icon value into a WPF image of the matching Windows system icon for binding.
 * SystemIconFor picks the GDI icon, and Convert turns its handle into a BitmapSource; converting
 * back is not supported.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using System.Windows.Interop;
using System.Windows.Media.Imaging;
using Prilelia.Wpf.Enums;

namespace Prilelia.Wpf.Converters
{
    /// <summary>
    /// Gives the system icon for a message icon value. None, a null value and the Prilelia icon
    /// (whose image is not in the tree) give no image.
    /// </summary>
    public class MessageEnumToImageConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A value that is not a MessageBoxWindowIcons becomes null through the as cast, so it
            // gives no image.
            var icon = SystemIconFor(value as MessageBoxWindowIcons?);
            if (icon == null)
            {
                return null;
            }
            // Int32Rect.Empty takes the whole icon, and the empty size options keep its own size.
            return Imaging.CreateBitmapSourceFromHIcon(icon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
        }

        private static Icon SystemIconFor(MessageBoxWindowIcons? icon)
        {
            switch (icon)
            {
                case MessageBoxWindowIcons.Information: return SystemIcons.Information;
                case MessageBoxWindowIcons.Question:
                // Question and Confirmation share the question-mark icon.
                case MessageBoxWindowIcons.Confirmation: return SystemIcons.Question;
                case MessageBoxWindowIcons.Shield: return SystemIcons.Shield;
                // Stop shows the system error icon.
                case MessageBoxWindowIcons.Stop: return SystemIcons.Error;
                case MessageBoxWindowIcons.Warning: return SystemIcons.Warning;
                default: return null;
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
