using System.Windows;
using System.Windows.Controls;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Wpf
{
    /// <summary>
    /// Button form whose content above the buttons is the detail part a derived form builds,
    /// followed by an optional detail area (options and the like).
    /// </summary>
    public abstract class ButtonFormWithDetails : PrileliaButtonForm
    {
        protected ButtonFormWithDetails() : base()
        {
        }

        protected ButtonFormWithDetails(PrileliaButtonFormViewModel viewModel) : base(viewModel)
        {
        }

        /// <summary>
        /// Called while the form is built in the base constructor, before a derived constructor
        /// body has run.
        /// </summary>
        protected abstract FrameworkElement ButtonDetailFormContent();

        /// <summary>
        /// The area below the detail part; none by default.
        /// </summary>
        protected virtual FrameworkElement CreateDetailAreaContent()
        {
            return null;
        }

        protected override FrameworkElement CreateButtonFormContent()
        {
            var content = ButtonDetailFormContent();
            var detailArea = CreateDetailAreaContent();
            if (detailArea == null)
            {
                return content;
            }
            var panel = new DockPanel() { LastChildFill = true };
            DockPanel.SetDock(detailArea, Dock.Bottom);
            panel.Children.Add(detailArea);
            if (content != null)
            {
                panel.Children.Add(content);
            }
            return panel;
        }
    }
}
