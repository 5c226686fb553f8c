namespace Prilelia.Excelerator.Sage200.UI.NominalReconciliation
{
    /// <summary>
    /// Options panel of NLTranReconBrowseForm, bound to NLReconTransVM.
    /// </summary>
    public partial class TransactionsBrowseOptions
    {
        public TransactionsBrowseOptions()
        {
            InitializeComponent();
        }
    }
}
