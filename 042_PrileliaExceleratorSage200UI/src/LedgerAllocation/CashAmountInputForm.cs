/*
 * A form that shows the cash amount input control and, after base setup, binds both the form and
 * that control to the view model it is given.
 */
using Prilelia.Excelerator.UI;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Excelerator.Sage200.UI.LedgerAllocation
{
    public class CashAmountInputForm : ValidationFormWithAsync<CashAmountInput>
    {
        protected override void InitForm()
        {
            base.InitForm();
        }

        protected override void SetViewModel(PrileliaBaseFormViewModel viewModel)
        {
            base.SetViewModel(viewModel);
            this.DataContext = viewModel;

            this.UserControlToShow.DataContext = viewModel;
        }
    }
}
