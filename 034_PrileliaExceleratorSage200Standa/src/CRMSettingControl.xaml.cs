/*
 * WPF control holding the CRM settings fields, built from its XAML markup.
 */
using System.Windows;
using System.Windows.Controls;

namespace Prilelia.Excelerator.Sage200.Standard
{
    public partial class CRMSettingControl : UserControl
    {
        public CRMSettingControl()
        {
            InitializeComponent();
        }
    }
}
