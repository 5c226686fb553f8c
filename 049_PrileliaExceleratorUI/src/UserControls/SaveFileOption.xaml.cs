/*
 * Loads the XAML layout, then fills the file format box with every EnumFileSaveFormat value.
 */
using System;
using System.Windows.Controls;
using Prilelia.Excelerator.Types.Configuration;

namespace Prilelia.Excelerator.UI.UserControls
{
    public partial class SaveFileOption : UserControl
    {
        public SaveFileOption()
        {
            InitializeComponent();
            CboFileSaveFormat.ItemsSource = Enum.GetValues(typeof(EnumFileSaveFormat));
        }
    }
}
