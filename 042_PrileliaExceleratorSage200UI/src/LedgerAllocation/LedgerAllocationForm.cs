/*
 * Hosts the allocation control in a modal dialog whose data context is the given view model.
 */
using Prilelia.Excelerator.UI.Views;
using Prilelia.Wpf.Models;
using Prilelia.Excelerator.Sage200.UI.LedgerAllocation;

namespace Prilelia.Excelerator.Sage200.UI.LedgerAllocation
{
    public partial class LedgerAllocationForm : ExceleratorBaseForm
    {
        public LedgerAllocationForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The data context is set before ShowDialog, which blocks until the dialog closes.
        /// </summary>
        public void ShowAllocate(BaseViewModel allocationViewModel)
        {
            this.AllocationControl.DataContext = allocationViewModel;

            this.lblTitle.Text = "Select items to allocate...";

            this.ShowDialog();
        }
    }
}
