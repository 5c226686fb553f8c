/*
 * Browse window whose left-hand button area holds a single PrintWindowOptions panel inside a new
 * StackPanel.
 */
using System.Windows.Controls;
using Prilelia.Excelerator.UI.Views;

namespace Prilelia.Excelerator.Sage200.UI.Invoicing
{
    public class InvoicingPrintForm : AdvBrowseForm
    {
        protected override StackPanel CreateButtonLeftSide()
        {
            var retVal = new StackPanel();
            var optionPanel = new PrintWindowOptions();

            retVal.Children.Add(optionPanel);

            return retVal;
        }
    }
}
