// Stand-in for ComponentOne's C1.WPF drop-down controls (not to be had): a header (what shows when
// closed) over content that shows while IsDropDownOpen. Only compiled here: WPF does not run under
// Mono. Own code, written from the program's calls.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.componentone.com/winfx/2006/xaml", "C1.WPF")]

namespace C1.WPF
{
    public enum DropDownDirection { BelowOrAbove, AboveOrBelow, ForceBelow, ForceAbove }

    public partial class C1DropDown : HeaderedContentControl
    {
        public static readonly DependencyProperty IsDropDownOpenProperty = DependencyProperty.Register(
            nameof(IsDropDownOpen), typeof(bool), typeof(C1DropDown),
            new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        public bool IsDropDownOpen
        {
            get { return (bool)GetValue(IsDropDownOpenProperty); }
            set { SetValue(IsDropDownOpenProperty, value); }
        }

        /// <summary>Closes the drop-down when focus leaves it.</summary>
        public bool AutoClose { get; set; } = true;

        public DropDownDirection DropDownDirection { get; set; }

        protected override void OnLostKeyboardFocus(System.Windows.Input.KeyboardFocusChangedEventArgs e)
        {
            base.OnLostKeyboardFocus(e);
            if (AutoClose && !IsKeyboardFocusWithin)
                IsDropDownOpen = false;
        }
    }

    /// <summary>A drop-down whose DropDown is shown when it is opened.</summary>
    public partial class C1DropDownButton : C1DropDown
    {
        public object DropDown
        {
            get { return Content; }
            set { Content = value; }
        }
    }

    public partial class C1TextBoxBase : TextBox
    {
    }
}

namespace C1.WPF.Document
{
    /// <summary>The views import this namespace but use none of its types.</summary>
    internal static class NamespaceMarker
    {
    }
}
