/*
 * Window for the transaction enquiry browse, with a trader picker in the top bar and an options
 * panel in the detail area. Its content is sized from the primary screen: on a 1920 by 1080 screen
 * it is 960 by 540, and the window width is capped at 1152.
 */
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.Views;
using Prilelia.Wpf.ViewModels;
using System.Windows;
using System.Windows.Controls;

namespace Prilelia.Excelerator.Sage200.UI.Trader
{
    public class TransactionEnquiryForm : AdvBrowseForm
    {
        public TransactionEnquiryForm()
        {
            UserControlToShow.Width = SystemParameters.PrimaryScreenWidth * 0.5;
            UserControlToShow.Height = SystemParameters.PrimaryScreenHeight * 0.5;
        }

        protected override FrameworkElement ContentTopBarLeft()
        {
            return new TransactionEnquiryControl();
        }

        protected override void InitForm()
        {
            base.InitForm();
            MaxWidth = SystemParameters.PrimaryScreenWidth * 0.6;
        }

        protected override void SetViewModel(PrileliaBaseFormViewModel viewModel)
        {
            // A null view model leaves the previous DataContext in place, and the base still
            // receives the call.
            if (viewModel!=null)
                UserControlToShow.DataContext = viewModel;
            base.SetViewModel(viewModel);
        }

        protected override FrameworkElement CreateDetailAreaContent()
        {
            return new TransactionEnquiryOptions();
        }
    }
}
