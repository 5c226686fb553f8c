/*
 * Supplies a converter from a flag to a grid selection mode, and the cash amount input form, which
 * binds the form and its hosted control to the same view model.
 */
namespace Prilelia.Excelerator.Sage200.LedgerAllocation.Views
{
	public class SelectionModeConvertor : System.Windows.Data.IValueConverter
	{
		/// <summary>
		/// Uses Visual Basic's ToBoolean, so numbers and strings such as "True" are accepted as
		/// well as bools. True gives MultiRow and false gives SingleRow.
		/// </summary>
		public object Convert(object value, global::System.Type targetType, object parameter, global::System.Globalization.CultureInfo culture)
		{
			return global::Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(value) ? global::C1.WPF.DataGrid.DataGridSelectionMode.MultiRow : global::C1.WPF.DataGrid.DataGridSelectionMode.SingleRow;
		}

		public object ConvertBack(object value, global::System.Type targetType, object parameter, global::System.Globalization.CultureInfo culture)
		{
			// The value must be a DataGridSelectionMode or the cast throws, and only MultiRow
			// converts back to true.
			return (global::C1.WPF.DataGrid.DataGridSelectionMode)value == global::C1.WPF.DataGrid.DataGridSelectionMode.MultiRow;
		}
	}

	public class CashAmountInputForm : Prilelia.Excelerator.UI.ValidationFormWithAsync<Prilelia.Excelerator.Sage200.UI.LedgerAllocation.CashAmountInput>
	{
		protected override void InitForm()
		{
			base.InitForm();
		}

		protected override void SetViewModel(Prilelia.Wpf.ViewModels.PrileliaBaseFormViewModel viewModel)
		{
			base.SetViewModel(viewModel);
			this.DataContext = viewModel;
			this.UserControlToShow.DataContext = viewModel;
		}
	}
}
