using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.UserControls;
using C1.WPF;
using C1.WPF.DataGrid;
using C1.WPF.DataGrid.Filters;

namespace Prilelia.Excelerator.UI.UserControls
{
    /// <summary>
    /// Interaction logic for AdvBrowseControl.xaml
    /// </summary>
    public partial class AdvBrowseControl
    {
        private bool _isDone;

        public AdvBrowseControl()
        {
            InitializeComponent();

            DataContextChanged += BrowseControl_DataContextChanged;

            // Queue up the initial load on the data context - on the data context change is too early
            Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.ContextIdle, new Action(async () =>
            {
                if (ViewModel != null)
                {
                    InitialiseControls();

                    await ViewModel.LoadInitialData().ConfigureAwait(true);

                    // The handler is attached only after the initial load, so the initial filter
                    // text below is applied to loaded data rather than an empty grid.
                    FilterTextBox.TextChanged += FilterTextBox_TextChanged;

                    if (!string.IsNullOrWhiteSpace(ViewModel.InitialFilterValue))
                    {
                        FilterTextBox.Text = ViewModel.InitialFilterValue;
                    }
                }
            }));
        }

        public BindableMultiSelectDataGrid SourceGrid()
        {
            return GrdSource.Content as BrowseSelect;
        }

        /// <summary>
        /// Hard cast: throws InvalidCastException if DataContext is set to anything but a
        /// BasicBrowseViewModel, and yields null while DataContext is unset.
        /// </summary>
        public BasicBrowseViewModel ViewModel => (BasicBrowseViewModel)DataContext;

        private void BrowseControl_DataContextChanged(object sender, DependencyPropertyChangedEventArgs eargs)
        {
            if (ViewModel == null)
            {
                return;
            }

            PropertyChangedSubscription.Create(ViewModel, "SelectedData", (s, e) =>
            {
                // MinHeight only ever grows, so the selected grid keeps the tallest height it has
                // reached as the selection changes.
                GrdSelected.MinHeight = Math.Max(GrdSelected.MinHeight, GrdSelected.ActualHeight);
            });

            // Set the select all func so that we can guarantee that select all = everything
            ViewModel.SelectAllRecordsFunc = MoveAllRecords;
        }

        private void SetDisplay()
        {
            if (ViewModel.ShowMultipleRecordsForSelection)
            {
                return;
            }

            // The zero heights are set once; later resizes only recompute row 0.
            if (!_isDone)
            {
                // Set the row height of grd selected to 0
                GrdMain.RowDefinitions[1].Height = new GridLength(0);
                GrdMain.RowDefinitions[2].Height = new GridLength(0);
            }

            // Now set the source row definition to actual height minus teh specific row
            GrdMain.RowDefinitions[0].Height = new GridLength(ActualHeight - GrdMain.RowDefinitions[1].Height.Value, GridUnitType.Pixel);
            _isDone = true;
        }

        private void InitialiseControls()
        {
            if (DesignerProperties.GetIsInDesignMode(this))
            {
                // Ignore if we are running in the windows designer
                return;
            }

            // Without this WPF formats dates and numbers as en-US whatever the user culture is.
            Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag);

            try
            {
                if (!ViewModel.ShowColumnFilters)
                {
                    FilterTextBox.Focus();
                    FilterTextBox.SelectAll();
                }
            }
            catch (Exception)
            {
                // Ignore focus issues
            }

            // Removing before adding keeps a single subscription if the controls are initialised
            // more than once.
            PreviewKeyDown -= Process_PreviewKeyDown;
            PreviewKeyDown += Process_PreviewKeyDown;
        }

        private void CloseForm(object sender, bool isOk)
        {
            PreviewKeyDown -= Process_PreviewKeyDown;
        }

        private void RebindGrids(bool reloadAll)
        {
            if (reloadAll)
            {
                SourceGrid().Reload(false);
            }

            GrdSelected.Reload(false);
        }

        private async Task MoveAllRecords()
        {
            // With no column filters every row counts, so the view model selects all without
            // walking the grid rows.
            if (SourceGrid().FilteredColumns.Length > 0)
            {
                // So we need to select all that is actually visible in the panel
                var list = new List<object>();

                foreach (C1.WPF.DataGrid.DataGridRow row in SourceGrid().Rows)
                {
                    list.Add(row.DataItem);
                }

                await ViewModel.MoveItemsToSelected(list);
            }
            else
            {
                await ViewModel.SelectAll();
                SourceGrid().Refresh(false);
            }
        }

        private void Process_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (e.OriginalSource is Button)
            {
                return;
            }

            // Copy the key event args to pass to the grid
            var keyEventArgs = new KeyEventArgs(Keyboard.PrimaryDevice, PresentationSource.FromVisual(GrdSource), 0, e.Key) { };

            if (e.Key == Key.Up || e.Key == Key.Down)
            {
                if (e.OriginalSource is C1DataGrid)
                {
                    // Set the selected index to be zero, if there is a valid row
                    if (SetSelectedRecord())
                    {
                        keyEventArgs.RoutedEvent = Keyboard.KeyDownEvent;
                        GrdSource.RaiseEvent(keyEventArgs);
                    }

                    // Up and Down from the grid are always consumed here, so the grid never
                    // handles them itself.
                    e.Handled = true;
                    return;
                }
            }

            if (e.Key == Key.Escape)
            {
                // Don't let escape do its default - as if we do cancel - and then hit the OK button it will remove everything
                e.Handled = true;
                return;
            }

            if (e.Key == Key.Return && e.OriginalSource is C1DataGrid)
            {
                // Process a return on a grid when we are not doing lookups
                ViewModel.SourceMouseDoubleClick.Execute(GrdSource);
                e.Handled = true;
                return;
            }

            // While the filter box has focus, Delete edits the text as usual.
            if (e.Key == Key.Delete && !FilterTextBox.IsFocused)
            {
                // Process the delete key as a clear process do long as we are not in text mode
                FilterTextBox.Text = string.Empty;
                e.Handled = true;
            }
        }

        /// <summary>
        /// Sets the selected record to be zero if we don't have a selected index
        /// </summary>
        /// <returns>True if there already was a selected record</returns>
        private bool SetSelectedRecord()
        {
            // When there are no records - cannot set it
            if (SourceGrid().Rows.Count == 0)
            {
                return false;
            }

            if (SourceGrid().SelectedIndex == -1)
            {
                SourceGrid().SelectedIndex = 0;
                return false;
            }

            return true;
        }

        private void BrowseControlSizeChanged(object sender, System.Windows.SizeChangedEventArgs e)
        {
            SetDisplay();
        }

        private void FilterTextBox_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
        {
            C1FullTextSearchBehavior.GetFullTextSearchBehavior(SourceGrid()).Filter = FilterTextBox.Text;
        }

        private void OnClear(object sender, RoutedEventArgs e)
        {
            FilterTextBox.Text = string.Empty;
        }

        public void SetSourceGrid(object sender, PropertyChangedEventArgs e)
        {
            // The source grid is rebuilt only for this property; all other property changes are
            // ignored.
            if (e.PropertyName == "ShowBrowseContent")
            {
                BrowseSelect grd;

                // Throws NullReferenceException if the sender is not a BasicBrowseViewModel.
                if ((sender as BasicBrowseViewModel).ShowColumnFilters)
                {
                    grd = new BrowseSelectWithColumnFilter();
                }
                else
                {
                    grd = new BrowseSelectWithFullFilter();
                }

                // The content is set before the data context, so the new grid is already in the
                // tree when its bindings resolve.
                GrdSource.Content = grd;
                grd.DataContext = ViewModel;
            }
        }
    }
}
