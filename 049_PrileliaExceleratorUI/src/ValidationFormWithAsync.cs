using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Prilelia.Wpf.UserControls;

namespace Prilelia.Excelerator.UI
{
    /// <summary>
    /// Validation form for view models that run background work (ValidationWithAsyncViewModel):
    /// the status of that work is laid over the user control while its ShowAdorner is set.
    /// </summary>
    public class ValidationFormWithAsync<TUserControl> : ButtonFormWithValidation<TUserControl> where TUserControl : FrameworkElement, new()
    {
        public ValidationFormWithAsync() : base()
        {
        }

        protected override FrameworkElement ButtonDetailFormContent()
        {
            var content = base.ButtonDetailFormContent();
            var status = new AsyncStatus();
            status.SetBinding(FrameworkElement.DataContextProperty, new Binding("AsyncAdornerStatusViewModel"));
            status.SetBinding(UIElement.VisibilityProperty, new Binding("AsyncAdornerStatusViewModel.ShowAdorner") { Converter = new BooleanToVisibilityConverter() });
            var grid = new Grid();
            grid.Children.Add(content);
            grid.Children.Add(status);
            return grid;
        }
    }
}
