namespace Prilelia.Excelerator.Sage200.UI.Invoicing
{
    /// <summary>
    /// Layout choice of InvoicingPrintForm, bound to InvoicingPrintVM.
    /// </summary>
    public partial class PrintWindowOptions
    {
        public PrintWindowOptions()
        {
            InitializeComponent();
        }
    }
}
