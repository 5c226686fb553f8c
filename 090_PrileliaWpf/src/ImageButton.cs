using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Prilelia.Wpf
{
    /// <summary>
    /// Button showing an image beside (or instead of) its text; ImageLocation says where the image
    /// sits.
    /// </summary>
    public class ImageButton : Button
    {
        public static readonly DependencyProperty ImageProperty =
            DependencyProperty.Register("Image", typeof(ImageSource), typeof(ImageButton),
                new PropertyMetadata(null, (d, e) => ((ImageButton)d).Arrange()));

        public static readonly DependencyProperty TextProperty =
            DependencyProperty.Register("Text", typeof(string), typeof(ImageButton),
                new PropertyMetadata(null, (d, e) => ((ImageButton)d).Arrange()));

        public static readonly DependencyProperty ImageLocationProperty =
            DependencyProperty.Register("ImageLocation", typeof(ImageLocation), typeof(ImageButton),
                new PropertyMetadata(ImageLocation.Left, (d, e) => ((ImageButton)d).Arrange()));

        public ImageSource Image
        {
            get => (ImageSource)GetValue(ImageProperty);
            set => SetValue(ImageProperty, value);
        }

        public string Text
        {
            get => (string)GetValue(TextProperty);
            set => SetValue(TextProperty, value);
        }

        public ImageLocation ImageLocation
        {
            get => (ImageLocation)GetValue(ImageLocationProperty);
            set => SetValue(ImageLocationProperty, value);
        }

        /// <summary>
        /// Rebuilds the content from Image, Text and ImageLocation; with neither set, the Content
        /// given in XAML stays.
        /// </summary>
        private void Arrange()
        {
            if (Image == null && Text == null)
            {
                return;
            }
            var image = new Image() { Source = Image, Stretch = Stretch.None };
            if (ImageLocation == ImageLocation.Center || string.IsNullOrEmpty(Text))
            {
                Content = image;
                return;
            }
            var text = new TextBlock() { Text = Text, VerticalAlignment = VerticalAlignment.Center, Margin = new Thickness(3) };
            var dock = new DockPanel();
            DockPanel.SetDock(image, ImageLocation == ImageLocation.Top ? Dock.Top
                : ImageLocation == ImageLocation.Right ? Dock.Right
                : ImageLocation == ImageLocation.Bottom ? Dock.Bottom : Dock.Left);
            dock.Children.Add(image);
            dock.Children.Add(text);
            Content = dock;
        }
    }

    /// <summary>
    /// Image button of the browse forms, which change its enabled state as rows are selected.
    /// </summary>
    public class AdvImageButton : ImageButton
    {
    }
}
