/*
 * Code-behind for a user control with no logic beyond loading its XAML markup.
 */
using System.Windows.Controls;

namespace Prilelia.Excelerator.UI.UserControls
{
    public partial class DesignerRange : UserControl
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public DesignerRange()
        {
            // Without this call, the content defined in the XAML is never built.
            InitializeComponent();
        }
    }
}
