/*
 * Code-behind that only loads the XAML. Its DataContext is set from outside by
 * ConnectionScreenCoord's ViewModel setter.
 */
namespace Prilelia.Sage1000.UI.Views
{
    /// <summary>
    /// Interaction logic for MasterCompanySelection.xaml
    /// </summary>
    public partial class MasterCompanySelection : System.Windows.Controls.UserControl
    {
        public MasterCompanySelection()
        {
            this.InitializeComponent();
        }

        private void MasterCompanySelectionMainGrid_loaded(object sender, System.Windows.RoutedEventArgs e)
        {
            

        }
    }
}
