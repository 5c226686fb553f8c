/*
 * Drives an allocation dialog that matches payments and credit lines against invoice lines held in
 * a grid-bound collection of detail rows. Rows come in through CopyFromServiceResult. Grid edits
 * run OnListEdited, which validates one row and recomputes totals through CalculateDifference. The
 * Yes button auto-allocates: in cash mode the cash amount is spread over invoice lines in order;
 * otherwise credit-line amounts are spread over invoices and then charged back to the credit lines
 * as negative amounts. OK closes the dialog with an OK result while IsValid holds.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows.Media;
using Prilelia.Wpf;
using Prilelia.Wpf.Async;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;
using C1.WPF.DataGrid;
using Prilelia.Excelerator.UI.ViewModels;
using System.Windows.Controls;

namespace Prilelia.Excelerator.Sage200.UI.LedgerAllocation
{
    /// <summary>
    /// T needs a parameterless constructor because CopyFromServiceResult builds each row with new
    /// T().
    /// </summary>
    public class CashAllocationViewModel<T> : ValidationWithAsyncViewModel
        where T : AllocationDetailViewModel, new()
    {
        #region Private Fields

        private ObservableCollection<T> _allocations;
        private float _cashAmount;
        private float _allocateCashAmountThisTime;
        private bool _CashAllocation;
        private string _trader;
        private string _TraderName;
        private bool _IsNegativeUnAllocatedAmount;
        private float _unAllocatedAmount;
        private float _allocatedAmount;
        private float _discount;
        private float _outstanding;
        private bool _PopulateUnallocatedItems;

        #endregion

        #region Public Properties
        public ObservableCollection<T> Allocations
        {
            get
            {
                // Created on first read, so callers and bindings never see null, even before any
                // rows are loaded.
                if (_allocations == null)
                {
                    _allocations = new ObservableCollection<T>();
                }
                return _allocations;
            }
            set
            {
                SetPropertyValue(value, ref _allocations, "Allocations");
                // Recomputes Outstanding and AllocatedAmount from the new rows after the change
                // notification for Allocations.
                CalculateDifference();
            }
        }
        public float CashAmount
        {
            get
            {
                return _cashAmount;
            }
            set
            {
                SetPropertyValue(value, ref _cashAmount, "CashAmount");

            }
        }
        public float AllocateCashAmountThisTime
        {
            get
            {
                return _allocateCashAmountThisTime;
            }
            set
            {
                SetPropertyValue(value, ref _allocateCashAmountThisTime, "AllocateCashAmountThisTime");
            }
        }
        public bool CashAllocation
        {
            get
            {
                return _CashAllocation;
            }
            set
            {
                SetPropertyValue(value, ref _CashAllocation, "CashAllocation");
            }
        }
        public string Trader
        {
            get
            {
                return _trader;
            }
            set
            {
                SetPropertyValue(value, ref _trader, "Trader");
            }
        }
        public string TraderName
        {
            get
            {
                return _TraderName;
            }
            set
            {
                SetPropertyValue(value, ref _TraderName, "TraderName");
            }
        }
        public bool IsNegativeUnAllocatedAmount
        {
            get
            {
                return _IsNegativeUnAllocatedAmount;
            }
            set
            {
                SetPropertyValue(value, ref _IsNegativeUnAllocatedAmount, "IsNegativeUnAllocatedAmount");
            }
        }
        public float UnAllocatedAmount
        {
            get
            {
                return _unAllocatedAmount;
            }
            set
            {
                SetPropertyValue(value, ref _unAllocatedAmount, "UnAllocatedAmount");
            }
        }
        public float AllocatedAmount
        {
            get
            {
                return _allocatedAmount;
            }
            set
            {
                SetPropertyValue(value, ref _allocatedAmount, "AllocatedAmount");

            }
        }
        public float Discount
        {
            get
            {
                return _discount;
            }
            set
            {
                SetPropertyValue(value, ref _discount, "Discount");
            }
        }
        public float Outstanding
        {
            get
            {
                return _outstanding;
            }
            set
            {
                SetPropertyValue(value, ref _outstanding, "Outstanding");
            }
        }
        public bool PopulateUnallocatedItems
        {
            get
            {
                return _PopulateUnallocatedItems;
            }
            set
            {
                SetPropertyValue(value, ref _PopulateUnallocatedItems, "PopulateUnallocatedItems");
            }
        }
        #endregion

        #region CopyFromServiceResult
        /// <summary>
        /// Appends to any existing rows and adds to AllocatedAmount, so calling this twice counts
        /// rows twice. For example, cash 100 and rows 30 and 20 give Outstanding 50 and
        /// UnAllocatedAmount 50.
        /// </summary>
        public virtual void CopyFromServiceResult(List<AllocationDetailViewModel> res)
        {


            foreach (var r in res)
            {

                // Only the seven fields copied below are set on the new row; anything else keeps
                // the defaults of T.
                var vm = new T();

                vm.AllocateAmount = r.AllocateAmount;
                vm.OutstandingAmount = r.OutstandingAmount;
                vm.InvoiceNumber = r.InvoiceNumber;
                vm.InvoiceDate = r.InvoiceDate;
                vm.DueDate = r.DueDate;
                vm.InstrumentType = r.InstrumentType;
                vm.Reference = r.Reference;
                this.AllocatedAmount += vm.AllocateAmount;

                Allocations.Add(vm);
            }

            Outstanding = AllocateCashAmountThisTime - AllocatedAmount;
            UnAllocatedAmount = Outstanding;
        }
        #endregion

        public IPrileliaCommand AllocationChanged { get; set; }
        public IPrileliaCommand OnListEdited { get; set; }
        public IPrileliaCommand AllocateOneItemCommand { get; set; }

        public CashAllocationViewModel()
        {
            Header = "Allocation Entry...";
            Buttons = MessageBoxWindowButtons.YesNoOK;
            YesButtonCaption = "Auto Allocate";
            new CancelCommand();
            // Starts valid, so OK is enabled until something clears IsValid.
            IsValid = true;
            // Yes runs the auto-allocation and is enabled only while IsMandatoryFieldsValid is
            // true.
            YesCommand = new RelayCommand(PerformCalculation, CanPerformCalculation);
            OKCommand = new RelayCommand(m =>
            {
                Result = MessageBoxWindowResult.OK;
                CloseWindow.Invoke();
            },
            m => IsValid);
            YesButtonTooltip = "Auto Allocation";
            // Expects the grid as its parameter and uses the edited row's index as an index into
            // Allocations, so the grid's row order must match the collection's order.
            OnListEdited = new RelayCommand(o =>
            {
                var c1grid = (o as C1DataGrid);
                int selectedRowIndex = c1grid.CurrentCell.Row.Index;
                var allocationItem = this.Allocations[selectedRowIndex];

                // Absolute values are compared so that credit lines holding negative amounts are
                // checked the same way; for example, outstanding 40 with an allocation of -50
                // fails.
                if (Math.Abs(allocationItem.AllocateAmount) > Math.Abs(allocationItem.OutstandingAmount))
                {
                    c1grid.CurrentCell.Presenter.ToolTip = "Cannot allocation more than is outstanding";
                    c1grid.CurrentCell.Presenter.Background = new SolidColorBrush(Colors.Red);

                    var errors = new List<ValidationResult>();
                    errors.Add(new ValidationResult(false,
                        string.Format("Cannot allocation more than is outstanding line {0} item:{1}", selectedRowIndex, Allocations[selectedRowIndex].InvoiceNumber)));

                    // Errors are keyed per row, such as AllocationAmount3 for row 3, so the else
                    // branch clears only that row's entry by passing null.
                    this.AdjustStatusList(string.Format("AllocationAmount{0}", selectedRowIndex), errors);
                }
                else
                {
                    c1grid.CurrentCell.Presenter.ToolTip = "";
                    c1grid.CurrentCell.Presenter.Background = new SolidColorBrush(Colors.White);

                    this.AdjustStatusList(string.Format("AllocationAmount{0}", selectedRowIndex), null);
                }
                // CalculateDifference takes absolute values, so running it before the sign flip
                // below gives the same totals.
                this.CalculateDifference();

                //if the allocation is of a credit note reversing the received amount
                if (allocationItem.IsCreditLine && allocationItem.AllocateAmount > 0)
                {
                    allocationItem.AllocateAmount *= -1;
                }

                // Re-queries whether OK is enabled, which depends on IsValid.
                OKCommand.RaiseCanExecuteChanged();

            });
            // Fills the current row with its whole outstanding amount, negated on credit lines:
            // outstanding 40 becomes 40 on an invoice and -40 on a credit line. Totals are not
            // recomputed here.
            AllocateOneItemCommand = new RelayCommand(o => // parameter is Grid
            {
                var item = (o as C1DataGrid).CurrentRow.DataItem as AllocationDetailViewModel;
                item.AllocateAmount = item.IsCreditLine ? -item.OutstandingAmount : item.OutstandingAmount;
            });
        }

        /// <summary>
        /// Funds are the cash amount when in cash mode, plus the absolute amounts on credit lines;
        /// the absolute invoice allocations form AllocatedAmount. Outstanding is the absolute gap,
        /// so it does not show which side is larger. Example: cash mode with 100, invoices
        /// allocated 60 and 30, and a credit line of 20 give funds 120, AllocatedAmount 90 and
        /// Outstanding 30.
        /// </summary>
        public void CalculateDifference()
        {
            float total = CashAllocation ? this.AllocateCashAmountThisTime : 0;

            float outstandingsTotal = 0;

            for (int i = 0; i < Allocations.Count; i++)
            {
                //if its a credit note
                if (Allocations[i].IsCreditLine)
                {
                    total += Math.Abs(Allocations[i].AllocateAmount);
                }
                else
                {
                    outstandingsTotal += Math.Abs(Allocations[i].AllocateAmount);
                }
            }
            this.Outstanding = Math.Abs(outstandingsTotal - total);
            this.AllocatedAmount = outstandingsTotal;
        }
        /// <summary>
        /// Clears every invoice allocation, then walks the rows in order, skipping credit lines. It
        /// fills each invoice with its full outstanding until one can take the remainder, and
        /// returns what could not be placed. Example: 100 over invoices outstanding 60 and 50 gives
        /// 60 and 40 and returns 0; 150 gives 60 and 50 and returns 40. A negative amount skips the
        /// loop and is returned unchanged, after the clearing.
        /// </summary>
        private float AutoAllocateAmount(float amount)
        {
            float AmountToAllocate = 0;

            //remove any existing allocation
            for (int i = 0; i < Allocations.Count; i++)
            {
                //if its an invoice or debit note
                if (!Allocations[i].IsCreditLine)
                {
                    Allocations[i].AllocateAmount = 0;
                }
            }
            AmountToAllocate = amount;

            int index = 0;

            while (AmountToAllocate >= 0 && index < Allocations.Count)
            {
                //if its a credit note
                if (Allocations[index].IsCreditLine)
                {
                    index++;
                    continue;
                }
                //if there's already an amount allocated skip
                if (Math.Round(Convert.ToDouble(Allocations[index].AllocateAmount), 2) > 0)
                {
                    index++;
                    continue;
                }
                // When this line can absorb the rest, it gets exactly the remainder and the walk
                // stops with nothing left.
                if (Math.Round(Convert.ToDouble(Allocations[index].OutstandingAmount), 2) >= AmountToAllocate)
                {
                    Allocations[index].AllocateAmount = AmountToAllocate;
                    AmountToAllocate = 0;
                    break;
                }
                else
                {
                    Allocations[index].AllocateAmount = Allocations[index].OutstandingAmount;
                    AmountToAllocate = AmountToAllocate - Allocations[index].OutstandingAmount;
                    index++;
                }
            }
            return AmountToAllocate;
        }
        /// <summary>
        /// Sums the signed AllocateAmount of every row passed, so credit lines held as negative
        /// amounts reduce the total.
        /// </summary>
        private float CalculateAllocationAmt(ObservableCollection<AllocationDetailViewModel> allocs)
        {
            float Amt = 0;
            foreach (AllocationDetailViewModel alloc in allocs)
            {
                Amt = Amt + alloc.AllocateAmount;
            }
            return Amt;
        }

        private bool _isMandatoryFieldsValid;
        private string _header;

        /// <summary>
        /// Gates the Yes button through CanPerformCalculation.
        /// </summary>
        public bool IsMandatoryFieldsValid
        {
            get
            {
                return _isMandatoryFieldsValid;
            }
            set
            {
                SetPropertyValue(value, ref _isMandatoryFieldsValid, "IsMandatoryFieldsValid");
            }
        }

        public string Header
        {
            get
            {
                return _header;
            }
            set
            {
                SetPropertyValue(value, ref _header, "Header");
            }
        }

        private void PerformCalculation(object o)
        {

            // In cash mode the cash amount goes onto invoices and totals are recomputed; nothing
            // is charged to credit lines.
            if (this.CashAllocation)
            {
                AutoAllocateAmount(this.AllocateCashAmountThisTime);
                CalculateDifference();
                return;
            }

            float AmountToAllocate = 0;
            // Funds from each credit line are the absolute value of its existing allocation when
            // that rounds above zero, and otherwise its full outstanding.
            for (int i = 0; i < Allocations.Count; i++)
            {
                //if its a credit note
                if (Allocations[i].IsCreditLine)
                {
                    AmountToAllocate += Math.Round(Convert.ToDouble(Math.Abs(Allocations[i].AllocateAmount)), 2) > 0 ? (Math.Abs(Allocations[i].AllocateAmount)) : Allocations[i].OutstandingAmount;
                }
            }

            // The amount actually placed on invoices: the funds minus the leftover that
            // AutoAllocateAmount returns.
            float unAllocAmount = AmountToAllocate - AutoAllocateAmount(AmountToAllocate);

            // If nothing was placed on invoices, Outstanding is set to 0 and the credit lines are
            // left unchanged, without recomputing totals.
            if (Math.Round(Convert.ToDouble(unAllocAmount), 2) == 0)
            {
                Outstanding = 0;
                return;
            }

            // Charges the placed amount back to credit lines in order. Lines that are already
            // allocated count their absolute amount against it first, and the rest receive
            // negative amounts. Example: unallocated credits outstanding 50 and 30 with one
            // invoice outstanding 60 give funds of 80. The invoice gets 60, the credits then get
            // -50 and -10, and Outstanding ends at 0.
            int index = 0;
            while (unAllocAmount > 0 && index < Allocations.Count)
            {
                //skip lines that are not credit notes
                if (!Allocations[index].IsCreditLine)
                {
                    index++;
                    continue;
                }

                if (Math.Round(Convert.ToDouble(Math.Abs(Allocations[index].AllocateAmount)), 2) > 0)
                {
                    unAllocAmount = unAllocAmount - Math.Abs(Allocations[index].AllocateAmount);
                    index++;
                    continue;
                }
                if (Math.Round(Convert.ToDouble(Allocations[index].OutstandingAmount), 2) >= unAllocAmount)
                {
                    Allocations[index].AllocateAmount = -unAllocAmount;
                    unAllocAmount = 0;
                    break;
                }
                else
                {
                    Allocations[index].AllocateAmount = -Allocations[index].OutstandingAmount;
                    unAllocAmount = unAllocAmount - Allocations[index].OutstandingAmount;
                    index++;
                }
            }
            CalculateDifference();
        }

        private bool CanPerformCalculation(object o)
        {
            return this.IsMandatoryFieldsValid;
        }
    }
}
