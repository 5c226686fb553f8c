
namespace Prilelia.Excelerator.UI.Views
{
    using System;
    using Microsoft.VisualBasic.CompilerServices;

    [global::Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public class ExceleratorBaseExHandlingForm : System.Windows.Forms.Form
    {
        private void OnForm_Load(object sender, System.EventArgs e)
        {
            ExceptionHandler.SetHandleExceptions();
        }

        public ExceleratorBaseExHandlingForm()
        {
        }
    }
}
