namespace Prilelia.Excelerator.Sage200.UI.LedgerAllocation
{
    /// <summary>
    /// The cash amount box of CashAmountInputForm, bound to CashAmountInputViewModel.CashAmount.
    /// </summary>
    public partial class CashAmountInput
    {
        public CashAmountInput()
        {
            InitializeComponent();
        }
    }
}
