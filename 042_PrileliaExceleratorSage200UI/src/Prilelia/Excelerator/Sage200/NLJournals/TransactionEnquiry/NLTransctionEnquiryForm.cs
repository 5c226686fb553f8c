/*
 * A download browse form sized from the primary screen. The hosted control gets half the screen's
 * width and height, and the window is capped at 60% of the width, so a 1920-pixel-wide screen
 * gives 960 and 1152. The view model becomes the hosted control's DataContext, and the detail area
 * shows NLTransactionEnquiryOptions.
 */
using System.Windows;
using Prilelia.Excelerator.UI.Views;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Excelerator.Sage200.NLJournals.TransactionEnquiry
{

    public class NLTransctionEnquiryForm : DownloadBrowseForm
    {
        public NLTransctionEnquiryForm()
		{
            UserControlToShow.Width = SystemParameters.PrimaryScreenWidth * 0.5;
            UserControlToShow.Height = SystemParameters.PrimaryScreenHeight * 0.5;

        }

        protected override void InitForm()
        {
            base.InitForm();
            this.MaxWidth = SystemParameters.PrimaryScreenWidth * 0.6;
        }

        protected override void SetViewModel(PrileliaBaseFormViewModel viewModel)
        {
            // A null view model leaves the control's current DataContext in place but is still
            // passed on to the base.
            if (viewModel != null)
            {
                UserControlToShow.DataContext = viewModel;
            }

            base.SetViewModel(viewModel);
        }

        protected override FrameworkElement CreateDetailAreaContent()
        {
            return new NLTransactionEnquiryOptions();
        }
    }
}
