namespace Prilelia.Excelerator.Sage200.NLJournals.TransactionEnquiry
{
    /// <summary>
    /// Options panel of NLTransctionEnquiryForm, bound to NLTransactionEnquiryVM.
    /// </summary>
    public partial class NLTransactionEnquiryOptions
    {
        public NLTransactionEnquiryOptions()
        {
            InitializeComponent();
        }
    }
}
