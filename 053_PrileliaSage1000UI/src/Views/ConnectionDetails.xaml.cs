/*
 * Asks the BaseConnectionViewModel in DataContext to load connection settings when the grid loads.
 */
namespace Prilelia.Sage1000.UI.Views
{
    /// <summary>
    /// Interaction logic for ConnectionDetails.xaml
    /// </summary>
    public partial class ConnectionDetails : System.Windows.Controls.UserControl
    {
        public ConnectionDetails()
        {
            this.InitializeComponent();
        }


        private async void ConnectionDetailsGrid_Loaded(object sender, System.Windows.RoutedEventArgs e)
        {
            // The DataContext must be a BaseConnectionViewModel, or this cast throws. The handler
            // is async void, so an exception here is not returned to any caller.
            await ((Prilelia.Sage1000.UI.ViewModels.BaseConnectionViewModel)this.DataContext).LoadConnectionSettings();
        }
    }
}
