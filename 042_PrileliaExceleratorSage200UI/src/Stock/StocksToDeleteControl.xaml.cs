/*
 * A WPF control that lists stock items with tick boxes so the ticked ones can be deleted. On
 * Loaded it adds read-only text columns for Code, Name and Description. It then fills the grid
 * from StockAPI, wrapping each item in ExtendedStockDTO to hold a selection flag. Ticking updates
 * a count label and enables OK only while at least one item is ticked. OK asks for confirmation,
 * deletes the ticked codes in one call and reloads the grid, while the other button closes the
 * hosting Windows Forms window. StockAPI must be set before Loaded fires, and InActiveProducts is
 * read on every load.
 */
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Wpf;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;
using System.Windows.Interop;
using System.Windows.Media;
using Button = System.Windows.Controls.Button;
using UserControl = System.Windows.Controls.UserControl;

namespace Prilelia.Excelerator.Sage200.UI.Stock
{
    public partial class StocksToDeleteControl : UserControl
    {
        public delegate bool OkHandler(List<Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerDTO> selectedItems);



        /// <summary>
        /// Property names that become grid columns, added by SetInternalBinding and read by
        /// SetDisplayProperties.
        /// </summary>
        private List<String> _defaultBindProperties = new List<string>();

        /// <summary>
        /// Passed to GetStockItems on each reload, so a change takes effect at the next BoundGrid.
        /// </summary>
        public bool InActiveProducts;

        private bool _isOk = false;

        public IStockAPI StockAPI { get; set; }
        public StocksToDeleteControl()
        {
            InitializeComponent();
        }



        public bool IsOk
        {
            get { return _isOk; }
        }

        private void OnExit(object sender, EventArgs e)
        {
            // OK is identified by the button's Name "btnOk". Any other button closes the host form
            // instead.
            _isOk = (((Button)sender).Name == "btnOk");
            if (_isOk)
            {
                if (CustomMessage.ShowMessage("Are you sure to delete selected stock(s)?", "Confirmation...",
                        MessageBoxIcon.Question, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button1) == DialogResult.No)
                {
                    // Answering No leaves the form open with the ticks unchanged.
                    return;
                }

                // The cast relies on ItemsSource being the List that BoundGrid assigns.
                List<ExtendedStockDTO> stocksToDelete = ((List<ExtendedStockDTO>)grdItems.ItemsSource).Where(stock => stock.IsSelected).ToList();

                if (stocksToDelete.Count > 0)
                {
                    try
                    {
                        // All ticked codes are sent in one call. If it throws, the error is shown,
                        // no reload happens and the ticks stay as they were.
                        StockAPI.Delete(stocksToDelete.Select(v => v.Code).ToList());
                        // The reload creates new wrappers whose IsSelected starts false, so every
                        // tick is cleared and the count below reads 0.
                        BoundGrid();
                        grdItems.Refresh(false, true, true, true, true);
                        CustomMessage.ShowMessage("Delete successful.", "Successful...", MessageBoxIcon.Asterisk, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1);

                        numberOfCustomersSelected.Text = "Number of selected stock item(s) : " + ((List<ExtendedStockDTO>)grdItems.ItemsSource).Where(stock => stock.IsSelected).Count().ToString();
                    }
                    catch (Exception ex)
                    {
                        CustomMessage.ShowMessage(ex.Message, "Error on deleting...", MessageBoxIcon.Error, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1);
                    }

                }
                else
                {
                    CustomMessage.ShowMessage("Please select stock(s) to delete.", "Select...", MessageBoxIcon.Asterisk, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1);
                }
            }
            else
            {
                System.Windows.Forms.Control.FromChildHandle(((HwndSource)PresentationSource.FromVisual((Visual)sender)).Handle).FindForm().Close();
            }
        }
        private void OnCheckedChanged(object sender, RoutedEventArgs e)
        {
            // Counts across the whole list, including rows hidden by the text filter.
            int selectedItems = ((List<ExtendedStockDTO>)grdItems.ItemsSource).Where(stock => stock.IsSelected).Count();
            numberOfCustomersSelected.Text = "Number of selected stock item(s) : " + selectedItems.ToString();
            btnOk.IsEnabled = selectedItems > 0;
        }

        private void BoundGrid()
        {
            // Clearing first makes the grid take the new list as a fresh source.
            grdItems.ItemsSource = null;
            grdItems.ItemsSource = StockAPI.GetStockItems(InActiveProducts).Select(s => new ExtendedStockDTO(s)).ToList(); ;
        }

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            // Columns are built before the rows are bound, and OK starts disabled because nothing
            // is ticked yet.
            SetInternalBinding();
            BoundGrid();
            btnOk.IsEnabled = false;
        }



        private void SetDisplayProperties()
        {

            var grid = grdItems;

            foreach (var bindProperty in _defaultBindProperties)
            {
                var textColumn = new C1.WPF.DataGrid.DataGridTextColumn();
                // Each name is a property path on ExtendedStockDTO. The same string is used for
                // binding, sorting, filtering and the header, so a name that does not match a
                // property gives an empty column.
                textColumn.Binding = new System.Windows.Data.Binding(bindProperty);

                textColumn.SortMemberPath = bindProperty;
                textColumn.FilterMemberPath = bindProperty;
                textColumn.Header = bindProperty;
                textColumn.IsReadOnly = true;
                grid.Columns.Add(textColumn);

            }


        }

        public void SetInternalBinding()
        {

            // Appends to the list on every call. The order here is the column order.
            _defaultBindProperties.Add("Code");
            _defaultBindProperties.Add("Name");
            _defaultBindProperties.Add("Description");


            SetDisplayProperties();
        }

        private void OnFilterTextChanged(object sender, TextChangedEventArgs e)
        {
            // Applies the typed text as the grid's full-text search filter on each change.
            C1.WPF.DataGrid.Filters.C1FullTextSearchBehavior.GetFullTextSearchBehavior(grdItems).Filter = filterTextBox.Text;
        }
    }

    /// <summary>
    /// Wraps a StockBrowseDTO for the grid, adding a tick state. Description comes from
    /// StockItemDescription. The empty setters discard edits, so Code, Name and Description always
    /// reflect the wrapped item, and IsSelected is the only state the wrapper keeps.
    /// </summary>
    public class ExtendedStockDTO
    {
        StockBrowseDTO _stockDTO;

        private bool _isSelected;
        public ExtendedStockDTO(StockBrowseDTO stockDTO)
        {
            _stockDTO = stockDTO;
        }

        public string Code
        {
            get { return _stockDTO.Code; }
            set { }
        }
        public string Name
        {
            get { return _stockDTO.Name; }
            set { }
        }

        public string Description
        {
            get { return _stockDTO.StockItemDescription; }
            set { }
        }

        public Boolean IsSelected
        {
            get { return _isSelected; }
            set { _isSelected = value; }
        }
    }
}
