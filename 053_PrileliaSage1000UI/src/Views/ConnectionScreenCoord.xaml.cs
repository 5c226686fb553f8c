/*
 * Hosts the connection screen and hands one ConnectionViewModel to itself, its menu control and
 * the MasterCompanySelection child whenever ViewModel is set.
 */
namespace Prilelia.Sage1000.UI.Views
{
    /// <summary>
    /// Interaction logic for ConnectionScreenCoord.xaml
    /// </summary>
    public partial class ConnectionScreenCoord : System.Windows.Controls.UserControl
    {
        public ConnectionScreenCoord()
        {
            this.InitializeComponent();
        }

        public Prilelia.Sage1000.UI.ViewModels.ConnectionViewModel ViewModel
        {
            get
            {
                return (Prilelia.Sage1000.UI.ViewModels.ConnectionViewModel)DataContext;
            }
            set
            {
                // The children get the same instance explicitly. The getter reads only this
                // control's DataContext, not the children's.
                this.DataContext = value;
                this.menuControl.ViewModel = value;
                this.MasterCompanySelection.DataContext = value;
            }
        }

        private void ConnScreenCoordMainGrid_Loaded(object sender, System.Windows.RoutedEventArgs e)
        {
        }
    }
}
