namespace Prilelia.Excelerator.Sage200.UI.Trader
{
    /// <summary>
    /// Top bar of TransactionEnquiryForm: the trader, picked from TransactionEnquiryVM.Traders.
    /// </summary>
    public partial class TransactionEnquiryControl
    {
        public TransactionEnquiryControl()
        {
            InitializeComponent();
        }
    }
}
