/*
 * Sizes and binds the cash allocation dialog. The hosted control is capped at 60% of the work
 * area's height, and the form is at least 600 by 400 and no wider than the primary screen. The
 * form and its control share the view model as data context.
 */
namespace Prilelia.Excelerator.Sage200.LedgerAllocation.Views
{
	public class CashAllocationForm<T> : Prilelia.Excelerator.UI.ValidationFormWithAsync<CashAllocation> where T : Prilelia.Excelerator.Sage200.UI.LedgerAllocation.AllocationDetailViewModel, new()
	{
		protected override void InitForm()
		{
			base.InitForm();
			this.MinWidth = 600;
			this.MinHeight = 400;
			this.MaxWidth = System.Windows.SystemParameters.PrimaryScreenWidth * 1;
		}

		public CashAllocationForm()
		{
			this.UserControlToShow.MaxHeight = (System.Convert.ToDouble(System.Windows.SystemParameters.WorkArea.Height) * 0.6);
		}

		protected override void SetViewModel(Prilelia.Wpf.ViewModels.PrileliaBaseFormViewModel viewModel)
		{
			base.SetViewModel(viewModel);
			this.DataContext = viewModel;
			this.UserControlToShow.DataContext = viewModel;
		}
	}
}
