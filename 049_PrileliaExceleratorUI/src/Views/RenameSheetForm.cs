/*
 * Rename-sheet dialog that reuses the copy-sheet control and focuses its sheet name box once the
 * form is initialised.
 */
using Prilelia.Excelerator.UI.UserControls;
using Prilelia.Wpf;
using System.Windows;
using System.Windows.Controls;

namespace Prilelia.Excelerator.UI.Views
{
    public class RenameSheetForm : ButtonFormWithValidation<CopySheetUC>
    {
        protected override void InitForm()
        {
            base.InitForm();
            UserControlToShow.TxtSheetName.Focus();
        }


    }
}
