/*
 * Backs a dialog that asks for an allocation type with OK and Cancel buttons, and exposes the
 * choice through IsAllocationOnly.
 */
namespace Prilelia.Excelerator.Sage200.LedgerAllocation.ViewModel
{
	public class AllocationTypeViewModel : Prilelia.Excelerator.UI.ViewModels.ValidationWithAsyncViewModel
	{
		private bool _IsAllocationOnly;

		public bool IsAllocationOnly
		{
			get
			{
				return this._IsAllocationOnly;
			}

			set
			{
				this.SetPropertyValue(value, ref this._IsAllocationOnly, "IsAllocationOnly");
			}
		}

		public AllocationTypeViewModel()
		{
			this.Caption = "Select allocation type";
			this.Buttons = Prilelia.Wpf.Enums.MessageBoxWindowButtons.OKCancel;
			Prilelia.Wpf.Async.CancelCommand cancel = new global::Prilelia.Wpf.Async.CancelCommand();
			// IsValid is true before the OK command exists, and the RaiseCanExecuteChanged call
			// below makes bound buttons re-read it, so OK is enabled at once.
			this.IsValid = true;
			this.OKCommand = new global::Prilelia.Wpf.RelayCommand(
					o =>
					{
						this.Result = global::Prilelia.Wpf.Enums.MessageBoxWindowResult.OK;
						this.CloseWindow();
					},
					o => this.IsValid);
			this.YesButtonTooltip = "Auto Allocation";
			this.OKCommand.RaiseCanExecuteChanged();
		}
	}
}
