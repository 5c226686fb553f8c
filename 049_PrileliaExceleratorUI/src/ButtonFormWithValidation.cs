using System.Windows;
using Prilelia.Wpf;

namespace Prilelia.Excelerator.UI
{
    /// <summary>
    /// Button form whose content is one user control of type TUserControl, created while the form
    /// is built, so a derived constructor can already use it. The control takes the view model as
    /// its data context.
    /// </summary>
    public class ButtonFormWithValidation<TUserControl> : ButtonFormWithDetails where TUserControl : FrameworkElement, new()
    {
        public ButtonFormWithValidation() : base()
        {
        }

        protected TUserControl UserControlToShow { get; private set; }

        protected override FrameworkElement ButtonDetailFormContent()
        {
            UserControlToShow = new TUserControl();
            return UserControlToShow;
        }
    }
}
