/*
 * Hosts PriceListToDeleteControl in the validation dialog, and hands the DeleteSupplierPriceListVM
 * given to the constructor to the control as its view model.
 */
using Prilelia.Excelerator.UI;

namespace Prilelia.Excelerator.Sage200.UI.SupplierPriceList
{
    public class DeletePriceListForm : ValidationFormWithAsync<PriceListToDeleteControl>
    {
        public DeletePriceListForm(DeleteSupplierPriceListVM vm)
        {
            ViewModel = vm;
        }

        protected override void SetViewModel(Wpf.ViewModels.PrileliaBaseFormViewModel viewModel)
        {
            base.SetViewModel(viewModel);
            UserControlToShow.ViewModel = (DeleteSupplierPriceListVM)viewModel;
        }
    }
}
