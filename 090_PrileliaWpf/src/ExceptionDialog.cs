/*
 * Builds the exception form's content in code rather than markup, binding each element by property
 * name to the form's data context. The heading and description come first. Below them is a row
 * with the detail toggle, the copy button and a Copied note. Last is the detail area, which holds
 * a tree of the exception and a box describing the selected node.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Prilelia.Wpf.Models;

namespace Prilelia.Wpf
{
    /// <summary>
    /// Shows an exception: heading and message, and on request the tree of its properties, with
    /// a button that copies the details to the clipboard.
    /// </summary>
    public class ExceptionDialog : PrileliaButtonForm
    {
        public ExceptionDialog() : base()
        {
        }

        public ExceptionDialog(ExceptionDialogViewModel viewModel) : base(viewModel)
        {
        }

        protected override FrameworkElement CreateButtonFormContent()
        {
            var panel = new StackPanel() { Margin = new Thickness(10) };
            // The paths name view model properties. WPF reports a wrong path only as a binding
            // trace message, so a typo leaves the element empty instead of failing.
            panel.SetBinding(FrameworkElement.WidthProperty, new Binding("UserControlWidth"));
            panel.Children.Add(BoundText("ErrorHeading", "AccentHeader16"));
            panel.Children.Add(BoundText("ErrorDescription", "Normal"));

            var tree = new TreeView() { Height = 250, Margin = new Thickness(0, 6, 0, 0) };
            // Each node's children come from its InnerException property and its text from Name,
            // so nested exceptions appear as deeper levels.
            tree.ItemTemplate = new HierarchicalDataTemplate()
            {
                ItemsSource = new Binding("InnerException"),
                VisualTree = TextFactory("Name")
            };
            tree.SetBinding(ItemsControl.ItemsSourceProperty, new Binding("ExceptionList"));
            var description = new TextBox() { IsReadOnly = true, TextWrapping = TextWrapping.Wrap, Height = 60 };
            // This binding reads the tree itself, not the data context, so the box shows the
            // Description of the selected node and nothing when no node is selected.
            description.SetBinding(TextBox.TextProperty, new Binding("SelectedItem.Description") { Source = tree });
            var details = new StackPanel();
            details.Children.Add(tree);
            details.Children.Add(description);
            // The whole detail area collapses while ExceptionControlIsVisible is false.
            details.SetBinding(VisibilityProperty, new Binding("ExceptionControlIsVisible") { Converter = new BooleanToVisibilityConverter() });

            var buttons = new StackPanel() { Orientation = Orientation.Horizontal, Margin = new Thickness(0, 6, 0, 0) };
            buttons.Children.Add(CommandButton("ShowDetailContent", "ShowDetailCommand"));
            buttons.Children.Add(CommandButton(null, "CopyToClipboardCommand", "Copy to Clipboard"));
            var copied = new TextBlock() { Text = "Copied", VerticalAlignment = VerticalAlignment.Center };
            copied.SetBinding(VisibilityProperty, new Binding("ShowCopied") { Converter = new BooleanToVisibilityConverter() });
            buttons.Children.Add(copied);

            panel.Children.Add(buttons);
            panel.Children.Add(details);
            return panel;
        }

        private static TextBlock BoundText(string path, string style)
        {
            var text = new TextBlock() { TextWrapping = TextWrapping.Wrap, Margin = new Thickness(0, 0, 0, 4) };
            text.SetBinding(TextBlock.TextProperty, new Binding(path));
            // Styles are looked up by key at run time, so a missing key leaves the default style
            // without raising an error.
            text.SetResourceReference(StyleProperty, style);
            return text;
        }

        private static FrameworkElementFactory TextFactory(string path)
        {
            // A template needs a factory so that each tree item gets its own TextBlock.
            var factory = new FrameworkElementFactory(typeof(TextBlock));
            factory.SetBinding(TextBlock.TextProperty, new Binding(path));
            return factory;
        }

        private static Button CommandButton(string captionPath, string commandPath, string caption = null)
        {
            var button = new Button() { Margin = new Thickness(0, 0, 6, 0), MinWidth = 90, Content = caption };
            if (captionPath != null)
            {
                // A bound caption replaces the fixed caption; without a caption path, the fixed
                // text stays.
                button.SetBinding(ContentProperty, new Binding(captionPath));
            }
            button.SetBinding(Button.CommandProperty, new Binding(commandPath));
            return button;
        }
    }
}
