/*
 * Backs a dialog that asks for a non-negative cash amount. OK starts disabled, and each change to
 * CashAmount sets IsValid before the value is stored. The subscription re-queries OK whenever
 * CashAmount changes.
 */
namespace Prilelia.Excelerator.Sage200.LedgerAllocation.ViewModel
{
	public class CashAmountInputViewModel : Prilelia.Excelerator.UI.ViewModels.ValidationWithAsyncViewModel
	{
		private decimal _cashAmount = 0;

		public CashAmountInputViewModel()
		{
			this.IsValid = false;
			this.OKCommand = new global::Prilelia.Wpf.RelayCommand(
					_ =>
					{
						this.Result = global::Prilelia.Wpf.Enums.MessageBoxWindowResult.OK;
						this.CloseWindow();
					},
					_ => this.IsValid);
			Prilelia.Wpf.Core.PropertyChangedSubscription.Create(this, "CashAmount", () => this.OKCommand.RaiseCanExecuteChanged());
		}

		public decimal CashAmount
		{
			get
			{
				return this._cashAmount;
			}

			set
			{
				// A negative amount disables OK, and zero is accepted.
				this.IsValid = value >= 0;
				this.SetPropertyValue(value, ref this._cashAmount, "CashAmount");
			}
		}
	}
}
