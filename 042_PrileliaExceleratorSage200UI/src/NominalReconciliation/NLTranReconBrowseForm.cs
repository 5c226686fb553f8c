/*
 * An advanced browse form whose detail area holds TransactionsBrowseOptions. Its help handler only
 * calls the base handler.
 */
using System.Windows;
using Prilelia.Excelerator.UI.Views;

namespace Prilelia.Excelerator.Sage200.UI.NominalReconciliation
{
    public class NLTranReconBrowseForm : AdvBrowseForm
    {
        protected override FrameworkElement CreateDetailAreaContent()
		{
            return new TransactionsBrowseOptions();
        }

        protected override void OnButtonHelp_Click(System.Object sender, RoutedEventArgs e)
        {
            base.OnButtonHelp_Click(sender, e);
        }
    }

}
