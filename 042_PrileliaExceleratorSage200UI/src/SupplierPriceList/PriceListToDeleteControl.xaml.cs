/*
 * Code-behind for the list of price list rows to delete; ViewModel is simply the DataContext cast
 * to DeleteSupplierPriceListVM.
 */
using System;
using System.Windows.Controls;
using System.Windows.Threading;
using C1.WPF.DataGrid.Filters;

namespace Prilelia.Excelerator.Sage200.UI.SupplierPriceList
{
    /// <summary>
    /// Interaction logic for PriceListToDeleteControl.xaml
    /// </summary>
    public partial class PriceListToDeleteControl
    {
        public PriceListToDeleteControl()
        {
            InitializeComponent();
            // Loading waits for ContextIdle, so it runs after the constructor returns and the form
            // has had a chance to assign ViewModel; if it is still null nothing loads.
            Dispatcher.BeginInvoke(DispatcherPriority.ContextIdle, (Action)(async () =>
            {
                if (ViewModel != null)
                {
                    await ViewModel.LoadInitialData().ConfigureAwait(true);
                }
            }));
        }
        public DeleteSupplierPriceListVM ViewModel
        {
            get => (DeleteSupplierPriceListVM)DataContext;
            set => DataContext = value;
        }

        /// <summary>
        /// Each text change pushes the box's text into the grid's full-text search filter.
        /// </summary>
        private void OnFilterTextChanged(object sender, TextChangedEventArgs e)
        {
            var filterBehavior = C1FullTextSearchBehavior.GetFullTextSearchBehavior(grdItems);
            filterBehavior.Filter = filterTextBox.Text;
        }
    }
}
