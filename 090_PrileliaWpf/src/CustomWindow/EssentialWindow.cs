using System;
using System.Windows;
using System.Windows.Controls;

namespace Prilelia.Wpf.CustomWindow
{
    /// <summary>
    /// Borderless window that draws its own caption buttons (help, minimise, maximise, close) into
    /// the placeholder a derived window supplies, and carries the Prilelia styles.
    /// </summary>
    public class EssentialWindow : Window
    {
        public EssentialWindow()
        {
            // A transparent window must have no system frame, so the frame is removed before a
            // derived constructor sets AllowsTransparency.
            WindowStyle = WindowStyle.None;
            Resources.MergedDictionaries.Add(WpfControlServer.PrileliaStyles);
            Loaded += (_, __) => AddWindowButtons();
        }

        public WindowButtonState MinimizeButtonState { get; set; } = WindowButtonState.Normal;

        public WindowButtonState MaximizeButtonState { get; set; } = WindowButtonState.Normal;

        /// <summary>
        /// The element that receives the caption buttons; without one the window shows none.
        /// </summary>
        protected virtual Decorator GetWindowButtonsPlaceholder()
        {
            return null;
        }

        protected virtual void OnButtonHelp_Click(object sender, RoutedEventArgs e)
        {
        }

        private void AddWindowButtons()
        {
            var placeholder = GetWindowButtonsPlaceholder();
            if (placeholder == null || placeholder.Child != null)
            {
                return;
            }
            var buttons = new StackPanel() { Orientation = Orientation.Horizontal };
            buttons.Children.Add(CaptionButton("?", WindowButtonState.Normal, OnButtonHelp_Click));
            buttons.Children.Add(CaptionButton("_", MinimizeButtonState, (_, __) => WindowState = WindowState.Minimized));
            buttons.Children.Add(CaptionButton("[]", MaximizeButtonState, (_, __) =>
                WindowState = WindowState == WindowState.Maximized ? WindowState.Normal : WindowState.Maximized));
            buttons.Children.Add(CaptionButton("X", WindowButtonState.Normal, (_, __) => Close()));
            placeholder.Child = buttons;
        }

        private static Button CaptionButton(string caption, WindowButtonState state, RoutedEventHandler onClick)
        {
            var button = new Button()
            {
                Content = caption,
                MinWidth = 24,
                Margin = new Thickness(1, 2, 1, 2),
                IsEnabled = state == WindowButtonState.Normal,
                Visibility = state == WindowButtonState.None ? Visibility.Collapsed : Visibility.Visible
            };
            button.Click += onClick;
            return button;
        }
    }
}
