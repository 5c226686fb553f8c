/*
 * Copy-sheet dialog that shows CopySheetUC with validated OK buttons and puts the cursor in the
 * sheet name box when the form initialises.
 */
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf;
using System.Windows;
using System.Windows.Controls;
using Prilelia.Wpf.Core;
using Prilelia.Excelerator.UI.UserControls;

namespace Prilelia.Excelerator.UI.Views
{
    public class CopySheetForm : ButtonFormWithValidation<CopySheetUC>
    {
        protected override void InitForm()
        {
            base.InitForm();
            UserControlToShow.TxtSheetName.Focus();
        }


    }
}
