/*
 * Hosts a RemoveUnusedRangesControl as the body of a button form, widens the OK button, and hands
 * each view model given to the form to that control as its data context.
 */
using Prilelia.Excelerator.UI.UserControls;
using System.Windows;
using Prilelia.Wpf;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Excelerator.UI.Views
{
    public class RemoveUnusedRangesFormWPF : PrileliaButtonForm
    {
        FrameworkElement _buttonFormContent;
        public RemoveUnusedRangesFormWPF()
        {
            BtnOK.Width = 120;
        }

        #region Protected Methods

        /// <inheritdoc />
        protected override void SetViewModel(PrileliaBaseFormViewModel viewModel)
        {
            // Relies on CreateButtonFormContent having run first, since that is where
            // _buttonFormContent is assigned.
            _buttonFormContent.DataContext = viewModel;
            base.SetViewModel(viewModel);
        }

        protected override FrameworkElement CreateButtonFormContent()
        {
            _buttonFormContent = new RemoveUnusedRangesControl();
            return _buttonFormContent;
        }

        #endregion
    }
}
