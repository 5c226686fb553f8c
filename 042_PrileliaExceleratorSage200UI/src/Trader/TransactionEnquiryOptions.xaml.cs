namespace Prilelia.Excelerator.Sage200.UI.Trader
{
    /// <summary>
    /// Options panel of TransactionEnquiryForm, bound to TransactionEnquiryVM.
    /// </summary>
    public partial class TransactionEnquiryOptions
    {
        public TransactionEnquiryOptions()
        {
            InitializeComponent();
        }
    }
}
