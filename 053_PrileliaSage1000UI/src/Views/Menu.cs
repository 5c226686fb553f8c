/*
 * Builds a menu strip with one Connection submenu holding a checkable master toggle and an item
 * that opens the master connection dialog. The ViewModel setter sets the DataContext, binds the
 * toggle's check state and gives it the view model's command, so it must run before either item is
 * used.
 */
using System.Windows.Controls;
using System.Windows.Data;
using Prilelia.Excelerator.UI;
using Prilelia.Sage1000.UI.ViewModels;

namespace Prilelia.Sage1000.UI.Views
{
    /// <summary>
    /// The connection dialog's menu: whether the company comes from the master database's
    /// company list, and the master database's own connection details.
    /// </summary>
    public class Menu : UserControl
    {
        private readonly MenuItem _useMaster = new MenuItem { Header = "Use Master", IsCheckable = true };
        private readonly MenuItem _configureMaster = new MenuItem { Header = "Master Connection" };

        public Menu()
        {
            // Fully qualified because inside this class the name Menu means this control itself.
            var menu = new System.Windows.Controls.Menu();
            var connection = new MenuItem { Header = "Connection" };
            connection.Items.Add(_useMaster);
            connection.Items.Add(_configureMaster);
            menu.Items.Add(connection);
            Content = menu;
            _configureMaster.Click += (sender, e) => new ButtonFormWithValidation<ConnectionDetails>().ShowDialog(ViewModel.MasterConnectionViewModel);
        }

        public ConnectionViewModel ViewModel
        {
            get => (ConnectionViewModel)DataContext;
            set
            {
                DataContext = value;
                // The binding has no source, so it resolves against the DataContext set just
                // above, which the item inherits.
                _useMaster.SetBinding(MenuItem.IsCheckedProperty, new Binding(nameof(ConnectionViewModel.UseMasterConnection)));
                _useMaster.Command = value.UseMasterCommand;
            }
        }
    }
}
