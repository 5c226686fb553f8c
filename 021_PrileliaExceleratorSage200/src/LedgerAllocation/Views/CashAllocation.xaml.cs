namespace Prilelia.Excelerator.Sage200.LedgerAllocation.Views
{
    /// <summary>
    /// The allocation grid of CashAllocationForm, bound to CashAllocationViewModel.
    /// </summary>
    public partial class CashAllocation
    {
        public CashAllocation()
        {
            InitializeComponent();
        }
    }
}
