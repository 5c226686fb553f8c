/*
 * Hosts the allocation type view in a validating form, gives the form and its hosted control the
 * same view model as data context, and caps the width at the primary screen's width.
 */
namespace Prilelia.Excelerator.Sage200.LedgerAllocation
{
	public class AllocationTypeForm : Prilelia.Excelerator.UI.ValidationFormWithAsync<Views.AllocationType>
	{
		public AllocationTypeForm()
		{
		}

		protected override void SetViewModel(Prilelia.Wpf.ViewModels.PrileliaBaseFormViewModel viewModel)
		{
			base.SetViewModel(viewModel);
			this.DataContext = viewModel;
			this.UserControlToShow.DataContext = viewModel;
		}

		protected override void InitForm()
		{
			base.InitForm();
			this.MaxWidth = System.Windows.SystemParameters.PrimaryScreenWidth * 1;
		}
	}
}
