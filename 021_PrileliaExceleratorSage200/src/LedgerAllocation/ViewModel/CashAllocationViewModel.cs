/*
 * Matches a cash amount, or a set of credit lines, against invoice lines in a grid and keeps the
 * running totals in Outstanding and AllocatedAmount. CopyFromServiceResult builds the rows, which
 * are then edited through OnListEdited and AllocateOneItemCommand or filled by the Auto Allocate
 * (Yes) command. Auto allocation uses AutoAllocateAmount to spread an amount over invoice lines in
 * list order. CashAllocation decides whether AllocateCashAmountThisTime counts as funds.
 */
namespace Prilelia.Excelerator.Sage200.LedgerAllocation.ViewModel
{
	public class CashAllocationViewModel<T> : Prilelia.Excelerator.UI.ViewModels.ValidationWithAsyncViewModel where T : AllocationDetailViewModel, new()
	{
		private System.Collections.ObjectModel.ObservableCollection<T> _allocations;

		private float _cashAmount = 0.00f;

		private float _allocateCashAmountThisTime = 0.00f;

		/// <summary>
		/// When true, CalculateDifference counts AllocateCashAmountThisTime as funds and the Yes
		/// command spreads it; when false, the credit lines fund the invoices.
		/// </summary>
		private bool _CashAllocation = false;

		private string _trader;

		private string _TraderName;

		private bool _IsNegativeUnAllocatedAmount = false;

		private float _unAllocatedAmount = 0.00f;

		private float _allocatedAmount = 0.00f;

		private float _discount = 0.00f;

		private float _outstanding = 0.00f;

		private bool _PopulateUnallocatedItems = false;

		private bool _isMandatoryFieldsValid;

		private string _header;

		/// <summary>
		/// The collection is created on first read, so callers can Add to it without assigning one.
		/// Only assigning a whole collection runs CalculateDifference; Add does not.
		/// </summary>
		public System.Collections.ObjectModel.ObservableCollection<T> Allocations
		{
			get
			{
				if (this._allocations == null)
				{
					this._allocations = new System.Collections.ObjectModel.ObservableCollection<T>();
				}

				return this._allocations;
			}

			set
			{
				this.SetPropertyValue(value, ref this._allocations, "Allocations");
				this.CalculateDifference();
			}
		}

		public float CashAmount
		{
			get
			{
				return this._cashAmount;
			}

			set
			{
				this.SetPropertyValue(value, ref this._cashAmount, "CashAmount");
			}
		}

		public float AllocateCashAmountThisTime
		{
			get
			{
				return this._allocateCashAmountThisTime;
			}

			set
			{
				this.SetPropertyValue(value, ref this._allocateCashAmountThisTime, "AllocateCashAmountThisTime");
			}
		}

		public bool CashAllocation
		{
			get
			{
				return this._CashAllocation;
			}

			set
			{
				this.SetPropertyValue(value, ref this._CashAllocation, "CashAllocation");
			}
		}

		public string Trader
		{
			get
			{
				return this._trader;
			}

			set
			{
				this.SetPropertyValue(value, ref this._trader, "Trader");
			}
		}

		public string TraderName
		{
			get
			{
				return this._TraderName;
			}

			set
			{
				this.SetPropertyValue(value, ref this._TraderName, "TraderName");
			}
		}

		public bool IsNegativeUnAllocatedAmount
		{
			get
			{
				return this._IsNegativeUnAllocatedAmount;
			}

			set
			{
				this.SetPropertyValue(value, ref this._IsNegativeUnAllocatedAmount, "IsNegativeUnAllocatedAmount");
			}
		}

		public float UnAllocatedAmount
		{
			get
			{
				return this._unAllocatedAmount;
			}

			set
			{
				this.SetPropertyValue(value, ref this._unAllocatedAmount, "UnAllocatedAmount");
			}
		}

		public float AllocatedAmount
		{
			get
			{
				return this._allocatedAmount;
			}

			set
			{
				this.SetPropertyValue(value, ref this._allocatedAmount, "AllocatedAmount");
			}
		}

		public float Discount
		{
			get
			{
				return this._discount;
			}

			set
			{
				this.SetPropertyValue(value, ref this._discount, "Discount");
			}
		}

		public float Outstanding
		{
			get
			{
				return this._outstanding;
			}

			set
			{
				this.SetPropertyValue(value, ref this._outstanding, "Outstanding");
			}
		}

		public bool PopulateUnallocatedItems
		{
			get
			{
				return this._PopulateUnallocatedItems;
			}

			set
			{
				this.SetPropertyValue(value, ref this._PopulateUnallocatedItems, "PopulateUnallocatedItems");
			}
		}

		/// <summary>
		/// Appends rows without clearing Allocations or resetting AllocatedAmount, so calling it
		/// again adds to the existing rows and total. IsCreditLine and Discount are not copied, so
		/// new rows start as non-credit lines with zero discount.
		/// </summary>
		public virtual void CopyFromServiceResult(global::System.Collections.Generic.List<AllocationDetailViewModel> res)
		{
			foreach (AllocationDetailViewModel c in res)
			{
				T ac = new T();
				ac.AllocateAmount = c.AllocateAmount;
				ac.OutstandingAmount = c.OutstandingAmount;
				ac.InvoiceNumber = c.InvoiceNumber;
				ac.InvoiceDate = c.InvoiceDate;
				ac.DueDate = c.DueDate;
				ac.InstrumentType = c.InstrumentType;
				ac.Reference = c.Reference;
				this.AllocatedAmount += ac.AllocateAmount;
				this.Allocations.Add(ac);
			}

			// Totals are derived from AllocatedAmount after all rows are summed; for example, cash
			// 100 with 30 already allocated gives Outstanding 70 and UnAllocatedAmount 70.
			this.Outstanding = this.AllocateCashAmountThisTime - this.AllocatedAmount;
			this.UnAllocatedAmount = this.Outstanding;
		}

		public Prilelia.Wpf.Async.IPrileliaCommand AllocationChanged
		{
			get;
			set;
		}

		public Prilelia.Wpf.Async.IPrileliaCommand OnListEdited
		{
			get;
			set;
		}

		public Prilelia.Wpf.Async.IPrileliaCommand AllocateOneItemCommand
		{
			get;
			set;
		}

		public CashAllocationViewModel()
		{
			this.Header = "Allocation Entry...";
			this.Buttons = Prilelia.Wpf.Enums.MessageBoxWindowButtons.AutoAllocateOKCancel;
			this.YesButtonCaption = "Auto Allocate";
			var cancel = new global::Prilelia.Wpf.Async.CancelCommand();
			this.IsValid = true;
			// This is Auto Allocate, enabled only while IsMandatoryFieldsValid is true. In cash
			// mode it spreads AllocateCashAmountThisTime over the invoice lines. Otherwise it
			// pools the credit lines, spreads that pool over the invoices, then draws on the
			// credit lines just enough to cover what the invoices took.
			this.YesCommand = new global::Prilelia.Wpf.RelayCommand(
					o =>
					{
						if (this.CashAllocation)
						{
							this.AutoAllocateAmount(this.AllocateCashAmountThisTime);
							this.CalculateDifference();
						}
						else
						{
							// A credit line adds its typed amount if that rounds above zero, and
							// otherwise adds its whole outstanding amount. For example, credits
							// typed -20 and 0 (outstanding 50) give a pool of 70.
							float c = 0.00f;
							for (var index = 0; index < this.Allocations.Count; index++)
							{
								if (this.Allocations[index].IsCreditLine)
								{
									c += (global::System.Math.Round(global::System.Convert.ToDouble(global::System.Math.Abs(this.Allocations[index].AllocateAmount)), 2) > 0) ? global::System.Math.Abs(this.Allocations[index].AllocateAmount) : this.Allocations[index].OutstandingAmount;
								}
							}

							// ac is what the invoices actually absorbed: the pool minus what
							// AutoAllocateAmount could not place. A pool of 70 over invoices
							// outstanding 30 and 25 leaves 15 unplaced, so ac is 55.
							float ac = c - this.AutoAllocateAmount(c);
							if (global::System.Math.Round(global::System.Convert.ToDouble(ac), 2) == 0)
							{
								this.Outstanding = 0.00f;
								return;
							}

							// Credit lines are walked in order. A line with a typed amount keeps
							// it, and that amount is counted against ac; any other line takes
							// minus the smaller of its outstanding amount and what remains.
							// Continuing the example, ac 55 counts 20 from the first credit and
							// sets the second to -35.
							int ad = 0;
							while (ac > 0 && ad < this.Allocations.Count)
							{
								if (!this.Allocations[ad].IsCreditLine)
								{
									ad++;
								}
								else if (global::System.Math.Round(global::System.Convert.ToDouble(global::System.Math.Abs(this.Allocations[ad].AllocateAmount)), 2) > 0)
								{
									ac -= global::System.Math.Abs(this.Allocations[ad].AllocateAmount);
									ad++;
								}
								else
								{
									if (global::System.Math.Round(global::System.Convert.ToDouble(this.Allocations[ad].OutstandingAmount), 2) >= ac)
									{
										this.Allocations[ad].AllocateAmount = -ac;
										ac = 0;
										break;
									}

									this.Allocations[ad].AllocateAmount = -this.Allocations[ad].OutstandingAmount;
									ac -= this.Allocations[ad].OutstandingAmount;
									ad++;
								}
							}

							this.CalculateDifference();
						}
					},
					o => this.IsMandatoryFieldsValid);
			// OK depends on IsValid, which starts true here, and OnListEdited re-queries it after
			// each edit.
			this.OKCommand = new global::Prilelia.Wpf.RelayCommand(
					o =>
					{
						this.Result = global::Prilelia.Wpf.Enums.MessageBoxWindowResult.OK;
						this.CloseWindow();
					},
					o => this.IsValid);
			this.YesButtonTooltip = "Auto Allocation";
			// The parameter must be the C1DataGrid. Its current row index is used as the position
			// in Allocations, so the grid's row order must match the collection.
			this.OnListEdited = new global::Prilelia.Wpf.RelayCommand(
					o =>
					{
						int index = (o as global::C1.WPF.DataGrid.C1DataGrid).CurrentCell.Row.Index;
						T allocation = this.Allocations[index];
						// Magnitudes are compared so that negative credit amounts are checked the
						// same way; outstanding 40 with -50 typed fails. Each row's validation
						// entry is keyed AllocationAmount plus its index.
						if (global::System.Math.Abs(allocation.AllocateAmount) > global::System.Math.Abs(allocation.OutstandingAmount))
						{
							(o as global::C1.WPF.DataGrid.C1DataGrid).CurrentCell.Presenter.ToolTip = "Cannot allocation more than is outstanding";
							(o as global::C1.WPF.DataGrid.C1DataGrid).CurrentCell.Presenter.Background = new global::System.Windows.Media.SolidColorBrush(
									System.Windows.Media.Colors.Red);
							var res = new System.Collections.Generic.List<System.Windows.Controls.ValidationResult>();
							res.Add(new System.Windows.Controls.ValidationResult(
										false,
										string.Format(
												"Cannot allocation more than is outstanding line {0} item:{1}",
												index,
												this.Allocations[index].InvoiceNumber)));
							this.AdjustStatusList(string.Format("AllocationAmount{0}", index), res);
						}
						else
						{
							(o as global::C1.WPF.DataGrid.C1DataGrid).CurrentCell.Presenter.ToolTip = string.Empty;
							(o as global::C1.WPF.DataGrid.C1DataGrid).CurrentCell.Presenter.Background =
									new global::System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.White);
							this.AdjustStatusList(string.Format("AllocationAmount{0}", index), null);
						}

						this.CalculateDifference();
						// This runs after CalculateDifference, which uses absolute values, so
						// turning a positive credit amount negative leaves the totals unchanged.
						if (allocation.IsCreditLine)
						{
							if (allocation.AllocateAmount > 0)
							{
								allocation.AllocateAmount = allocation.AllocateAmount * -1;
							}
						}

						this.OKCommand.RaiseCanExecuteChanged();
					});
			// Fills the current grid row with its whole outstanding amount, negated for a credit
			// line. The row's DataItem must be an AllocationDetailViewModel.
			this.AllocateOneItemCommand = new global::Prilelia.Wpf.RelayCommand(
					o =>
					{
						global::Prilelia.Excelerator.Sage200.LedgerAllocation.ViewModel.AllocationDetailViewModel
								detail =
								((o as global::C1.WPF.DataGrid.C1DataGrid).CurrentRow.DataItem as global::Prilelia.Excelerator.Sage200.LedgerAllocation.ViewModel.AllocationDetailViewModel);
						detail.AllocateAmount = detail.IsCreditLine ? -detail.OutstandingAmount : (float)detail.OutstandingAmount;
					});
		}

		/// <summary>
		/// Counts credit amounts, plus the cash in cash mode, as funds and invoice amounts as
		/// allocations, both as magnitudes, then stores the absolute gap in Outstanding. For cash
		/// 100, invoices 60 and 30 and a credit of -20: funds are 120, allocations 90, Outstanding
		/// 30 and AllocatedAmount 90. A surplus and a shortfall of the same size give the same
		/// Outstanding.
		/// </summary>
		public void CalculateDifference()
		{
			float c = this.CashAllocation ? this.AllocateCashAmountThisTime : 0.00f;
			float ac = 0.00f;
			for (var index = 0; index < this.Allocations.Count; index++)
			{
				if (this.Allocations[index].IsCreditLine)
				{
					c += global::System.Math.Abs(this.Allocations[index].AllocateAmount);
				}
				else
				{
					ac += global::System.Math.Abs(this.Allocations[index].AllocateAmount);
				}
			}

			this.Outstanding = global::System.Math.Abs(ac - c);
			this.AllocatedAmount = ac;
		}

		/// <summary>
		/// Clears every invoice line, then fills invoice lines in list order up to their
		/// outstanding amount (rounded to two places), skipping credit lines, and returns what it
		/// could not place. A negative amount is returned as it stands. For example, 100 over
		/// invoices outstanding 60 and 70 sets 60 and 40 and returns 0; over 30 and 20 it sets both
		/// in full and returns 50.
		/// </summary>
		private float AutoAllocateAmount(float amount)
		{
			float amountToAllocate = 0;
			for (var index = 0; index < this.Allocations.Count; index++)
			{
				if (!this.Allocations[index].IsCreditLine)
				{
					this.Allocations[index].AllocateAmount = 0.00f;
				}
			}

			amountToAllocate = amount;
			if (amountToAllocate < 0)
			{
				return amountToAllocate;
			}

			int index1 = 0;
			while (amountToAllocate >= 0 && index1 < this.Allocations.Count)
			{
				if (this.Allocations[index1].IsCreditLine)
				{
					index1++;
				}
				else if (global::System.Math.Round(global::System.Convert.ToDouble(this.Allocations[index1].AllocateAmount), 2) > 0)
				{
					index1++;
				}
				else if (global::System.Math.Round(global::System.Convert.ToDouble(this.Allocations[index1].OutstandingAmount), 2)
				         >= amountToAllocate)
				{
					this.Allocations[index1].AllocateAmount = amountToAllocate;
					amountToAllocate = 0;
					break;
				}
				else
				{
					this.Allocations[index1].AllocateAmount = this.Allocations[index1].OutstandingAmount;
					amountToAllocate -= this.Allocations[index1].OutstandingAmount;
					index1++;
				}
			}

			return amountToAllocate;
		}

		/// <summary>
		/// Gives the signed sum of AllocateAmount, so negative credit amounts offset invoice
		/// amounts, unlike CalculateDifference.
		/// </summary>
		private float CalculateAllocationAmt(System.Collections.ObjectModel.ObservableCollection<AllocationDetailViewModel> allocs)
		{
			float amount = 0.00f;
			foreach (AllocationDetailViewModel all in allocs)
			{
				amount += all.AllocateAmount;
			}

			return amount;
		}

		/// <summary>
		/// This gates the Auto Allocate button through the Yes command's can-execute check.
		/// </summary>
		public bool IsMandatoryFieldsValid
		{
			get
			{
				return this._isMandatoryFieldsValid;
			}

			set
			{
				this.SetPropertyValue(value, ref this._isMandatoryFieldsValid, "IsMandatoryFieldsValid");
			}
		}

		public string Header
		{
			get
			{
				return this._header;
			}

			set
			{
				this.SetPropertyValue(value, ref this._header, "Header");
			}
		}
	}
}
