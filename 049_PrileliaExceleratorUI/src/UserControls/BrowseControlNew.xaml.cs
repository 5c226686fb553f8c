/*
 * Hosts a browse grid whose rows come from the BasicBrowseViewModel held in DataContext, with a
 * text box that drives the grid's full-text search filter. Once a DataContext arrives, each
 * SourceDataChangedEvent rebinds GrdSource to SourceData and reloads it. Key presses become grid
 * navigation, the view model's double-click command, or clearing the filter. Resizing stretches
 * the grid to full height when only single selection is allowed.
 */
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.UserControls;
using C1.WPF.DataGrid;
using C1.WPF.DataGrid.Filters;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Prilelia.Excelerator.UI.UserControls
{
    public partial class BrowseControlNew : UserControl
    {
        public BrowseControlNew()
        {
            InitializeComponent();
            // ViewModel is only a cast of DataContext, so the view model's event can be hooked
            // only once a DataContext has arrived.
            DataContextChanged += BrowseControl_DataContextChanged;
        }

        private void BrowseControl_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            ViewModel.SourceDataChangedEvent += delegate
            {
                // ItemsSource is reassigned before Reload so the grid reloads from the view
                // model's current collection rather than the earlier one.
                GrdSource.ItemsSource = ViewModel.SourceData;
                GrdSource.Reload(false);
            };
        }

        public BasicBrowseViewModel ViewModel
        {
            // Throws InvalidCastException if DataContext holds anything other than a
            // BasicBrowseViewModel, and returns null while DataContext is null.
            get { return (BasicBrowseViewModel) DataContext; }
        }


        private bool _isDone;

        private void SetDisplay()
        {
            if (ViewModel.IsMultiSelectionAllowed)
            {
                return;
            }
            if (!_isDone)
            {
                GrdMain.RowDefinitions[1].Height = new GridLength(0);
                GrdMain.RowDefinitions[2].Height = new GridLength(0);
            }

            // Row 0 takes the control's height less row 1, which is 0 after the collapse above, so
            // an ActualHeight of 400 gives row 0 400 pixels.
            GrdMain.RowDefinitions[0].Height = new GridLength(ActualHeight -
                                                           GrdMain.RowDefinitions[1].Height.Value,
                                                           GridUnitType.Pixel);
            _isDone = true;
        }

        private void CloseForm(object sender, bool isOk)
        {
            PreviewKeyDown -= BrowseControl_PreviewKeyDown;
        }

        private void RebindGrids(bool reloadAll)
        {
            if (reloadAll)
                GrdSource.Reload(false);
            GrdSelected.Reload(false);
        }

        private void BrowseControl_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (e.OriginalSource is Button)
                return;
            // A copy of the key press aimed at GrdSource's presentation source, with a zero
            // timestamp, so it can be re-raised on the grid.
            KeyEventArgs args = new KeyEventArgs(Keyboard.PrimaryDevice, PresentationSource.FromVisual(GrdSource), 0,
                                                 e.Key);
            switch (e.Key)
            {
                case Key.Up:
                case Key.Down:
                    // With no row selected, the first arrow press only selects row 0; later
                    // presses are forwarded so the grid moves the selection itself.
                    if (SetSelectedRecord())
                    {
                        args.RoutedEvent = Keyboard.KeyDownEvent;
                        GrdSource.RaiseEvent(args);
                    }
                    e.Handled = true;
                    return;
                case Key.Escape:
                    e.Handled = true;
                    return;
                case Key.Return:
                    ViewModel.SourceMouseDoubleClick.Execute(GrdSource);
                    e.Handled = true;
                    return;
                case Key.Delete:
                    // Delete clears the filter only when focus is elsewhere, so inside the filter
                    // box it still deletes text normally.
                    if (!FilterTextBox.IsFocused)
                    {
                        FilterTextBox.Text = String.Empty;
                        e.Handled = true;
                    }
                    return;
            }
        }

        private bool SetSelectedRecord()
        {
            // Returns true only when a row is already selected; an empty grid is left untouched.
            if (GrdSource.Rows.Count == 0)
                return false;
            if (GrdSource.SelectedIndex == -1)
            {
                GrdSource.SelectedIndex = 0;
                return false;
            }
            return true;
        }

        private void BrowseControlSizeChanged(object sender, SizeChangedEventArgs e)
        {
            SetDisplay();
        }

        private void filterTextBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            C1FullTextSearchBehavior.GetFullTextSearchBehavior(GrdSource).Filter = FilterTextBox.Text;
        }

        private void OnClear(object sender, RoutedEventArgs e)
        {
            FilterTextBox.Text = String.Empty;
        }
    }
}
