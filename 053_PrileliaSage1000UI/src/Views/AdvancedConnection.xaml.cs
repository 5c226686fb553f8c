/*
 * Shows one labelled text box per module data source of a ConnectionViewModel, laid out two
 * modules to a row in DynamicGrid. Assigning ViewModel sets the DataContext and subscribes to its
 * PropertyChanged. Controls are added only when a ModuleDataSources change notification arrives.
 * Each text box is bound two-way to its module's DataSource, so typing updates the module object
 * directly.
 */
namespace Prilelia.Sage1000.UI.Views
{
    /// <summary>
    /// Interaction logic for AdvancedConnection.xaml
    /// </summary>
    public partial class AdvancedConnection : System.Windows.Controls.UserControl
    {
        public AdvancedConnection()
        {
            this.InitializeComponent();
        }
        public AdvancedConnection(Prilelia.Sage1000.UI.ViewModels.ConnectionViewModel vm) : this()
        {
            this.ViewModel = vm;
        }

        public Prilelia.Sage1000.UI.ViewModels.ConnectionViewModel ViewModel
        {
            get { return (Prilelia.Sage1000.UI.ViewModels.ConnectionViewModel)DataContext; }
            set
            {
                this.DataContext = value;
                // The grid is filled only from this handler. Assigning a view model whose module
                // list is already populated adds no controls until that view model raises a change
                // for ModuleDataSources.
                value.PropertyChanged += (o, e) =>
                {
                    if (e.PropertyName == nameof(value.ModuleDataSources))
                    {
                        InitialiseModuleList();
                    }
                };
            }
        }


        /// <summary>
        /// Builds dynamic UI for any "Modules" based on the
        /// configured databases
        /// Assumes a 2 column grid
        /// </summary>
        private void InitialiseModuleList()
        {
            // rowIndex counts rows opened so far, so controls use rowIndex-1 as their zero-based
            // row.
            var rowIndex = 0;
            var columnIndex = 0;
            // Starting at 2 makes the first module open a new row straight away.
            var columnCount = 2;
            
            foreach (var module in ViewModel.ModuleDataSources)
            {
                // Opens a new row after every second module. With three modules, modules 1 and 2
                // go in row 0, columns 0 to 3, and module 3 goes in row 1, columns 0 and 1.
                if(columnCount == 2)
                {
                    DynamicGrid.RowDefinitions.Add(new System.Windows.Controls.RowDefinition());
                    columnCount = 0;
                    columnIndex = 0;
                    rowIndex++;
                    
                }
                columnCount++;

                // One column definition is added per label and one per text box. Three modules
                // therefore add six column definitions, whatever row they land in.
                DynamicGrid.ColumnDefinitions.Add(new  System.Windows.Controls.ColumnDefinition());
                System.Windows.Controls.Label lbl = new System.Windows.Controls.Label
                {
                    Name = "lblModule_" + module.moduleName,
                    Content = module.moduleName,
                    FontSize = 12,
                    HorizontalAlignment = System.Windows.HorizontalAlignment.Right,
                    VerticalAlignment = System.Windows.VerticalAlignment.Center
                };
                System.Windows.Controls.Grid.SetRow(lbl, rowIndex-1);
                System.Windows.Controls.Grid.SetColumn(lbl, columnIndex);
                DynamicGrid.Children.Add(lbl);
                columnIndex++;

                DynamicGrid.ColumnDefinitions.Add(new System.Windows.Controls.ColumnDefinition());
                System.Windows.Controls.TextBox txt = new System.Windows.Controls.TextBox
                {
                    Name = "txtModule_" + module.moduleName,
                    FontSize = 12,
                    Width = 180,
                    HorizontalAlignment = System.Windows.HorizontalAlignment.Left,
                    VerticalAlignment = System.Windows.VerticalAlignment.Center
                };
                System.Windows.Data.Binding binding = new System.Windows.Data.Binding();
                binding.Mode = System.Windows.Data.BindingMode.TwoWay;
                binding.Source = module;
                // The path comes from nameof, so renaming DataSource on the module type keeps this
                // binding in step. TwoWay with Source set to the module object writes edits back
                // to that module, not to the DataContext.
                binding.Path = new System.Windows.PropertyPath(nameof(module.DataSource));
                txt.SetBinding(System.Windows.Controls.TextBox.TextProperty, binding);
                System.Windows.Controls.Grid.SetRow(txt, rowIndex-1);
                System.Windows.Controls.Grid.SetColumn(txt,columnIndex);
                DynamicGrid.Children.Add(txt);
                columnIndex++;
            }

            
        }

    }
}
