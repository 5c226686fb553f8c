/*
 * Dialog whose only content is a StatusListControl, with no other controls.
 */
using Prilelia.Excelerator.UI.UserControls;
using Prilelia.Wpf;
using System.Windows;


namespace Prilelia.Excelerator.UI.Views
{
    public class ValidationResultsOnly : PrileliaDialog
    {
        protected override FrameworkElement CreateDialogueContent()
        {
            var statusList = new StatusListControl();
            return statusList;

        }
    }
}
