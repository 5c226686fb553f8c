/*
 * A labelled password box whose Password dependency property and inner PasswordBox mirror each
 * other. Typing copies the box's text into Password, and a change to Password, for example from a
 * binding, is written back into the box through ShowPassword. Password binds two-way by default,
 * so a bound view model sees each keystroke.
 */
using System.Windows;
using System.Windows.Controls;

namespace Prilelia.Wpf.UserControls
{
    /// <summary>
    /// A password box with its label in front; Password can be bound, unlike PasswordBox's own.
    /// </summary>
    public class LabelledPasswordBox : UserControl
    {
        public static readonly DependencyProperty LabelProperty =
            DependencyProperty.Register("Label", typeof(string), typeof(LabelledPasswordBox), new PropertyMetadata(null));

        public static readonly DependencyProperty PasswordProperty =
            DependencyProperty.Register("Password", typeof(string), typeof(LabelledPasswordBox),
                new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                    (d, e) => ((LabelledPasswordBox)d).ShowPassword((string)e.NewValue)));

        private readonly PasswordBox _passwordBox = new PasswordBox() { MinWidth = 150 };

        public LabelledPasswordBox()
        {
            var label = new Label();
            // Source is this control, so the label follows Label whatever the DataContext is.
            label.SetBinding(ContentControl.ContentProperty, new System.Windows.Data.Binding("Label") { Source = this });
            // Setting Password here runs its change callback, which calls ShowPassword with the
            // text the box already holds; the equality check there keeps the box from being set
            // again.
            _passwordBox.PasswordChanged += (_, __) => Password = _passwordBox.Password;
            var panel = new DockPanel();
            panel.Children.Add(label);
            panel.Children.Add(_passwordBox);
            Content = panel;
        }

        public string Label
        {
            get => (string)GetValue(LabelProperty);
            set => SetValue(LabelProperty, value);
        }

        public string Password
        {
            get => (string)GetValue(PasswordProperty);
            set => SetValue(PasswordProperty, value);
        }

        private void ShowPassword(string password)
        {
            // Null is compared as the empty string, because the box holds an empty string rather
            // than null; a null Password therefore clears the box.
            if (_passwordBox.Password != (password ?? string.Empty))
            {
                _passwordBox.Password = password ?? string.Empty;
            }
        }
    }
}
