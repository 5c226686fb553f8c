/*
 * Lets the user pick records from one of several item sources, using two C1 data grids: a source
 * grid and, when multi-selection is allowed, a grid of chosen records. Clicking a source radio
 * button makes that source current, rebuilds the columns from its display properties and binds the
 * grids. Add and remove buttons, double-clicks and the Return key send the selected rows through
 * the current item's movement handler, then reload the grids and refresh the button states.
 * CanExecuteOk reports whether OK is possible: a selected source row in single mode, or any chosen
 * row in multi mode. An optional side panel shows the fields as a category tree. Hiding the panel
 * after changes raises VisibleFieldListChanged, and reordering source columns raises OrderChanged;
 * both pass fields stamped with display orders taken from the grid.
 */
using C1.WPF.DataGrid;
using C1.WPF.DataGrid.Filters;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.ViewModels;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media.Animation;
using DataGridTextColumn = C1.WPF.DataGrid.DataGridTextColumn;
using DataGridLength = C1.WPF.DataGrid.DataGridLength;
using DataGridSelectionMode = C1.WPF.DataGrid.DataGridSelectionMode;
using DataGridColumnEventArgs = C1.WPF.DataGrid.DataGridColumnEventArgs;

namespace Prilelia.Excelerator.UI.UserControls
{
    public partial class BrowseControl : UserControl, IComponentConnector, IStyleConnector
    {
        public delegate bool BeforeExitDelegate(bool isOk);

        public delegate void ExitHandler(bool isOk);

        public delegate void CanExecuteOkEventHandler(bool value);

        public delegate void OrderChangedEventHandler(IEnumerable<ExtendedBrowseFieldMetadata> fields);

        /// <summary>
        /// The refresh handler passed with this event is RefreshOnSelectionChanged, so a subscriber
        /// can hand back an item source to rebind after the visible fields change.
        /// </summary>
        public delegate void VisibleFieldListChangedEventHandler(IEnumerable<ExtendedBrowseFieldMetadata> fields, 
            Action<IItemSource> refreshHandler);

        /// <summary>
        /// Set when a field checkbox in the side tree is checked and cleared on each source
        /// radio-button click; hiding the panel raises VisibleFieldListChanged only while this is
        /// true.
        /// </summary>
        private bool _hasSelectionChanged = false;

        public event VisibleFieldListChangedEventHandler VisibleFieldListChanged;
        public event OrderChangedEventHandler OrderChanged;
        public void AddBottomRowOption(UIElement item) { }

        /// <summary>
        /// The source whose data the grids show; it is null until a radio-button click or
        /// RefreshData sets it, and most handlers dereference it.
        /// </summary>
        private IItemSource _currentItem;

        protected const string BtnOkName = "btnOk";

        public event CanExecuteOkEventHandler CanExecuteOk;

        /// <summary>
        /// Both grids share the same selection-changed and double-click handlers; the double-click
        /// handler tells them apart by grid name.
        /// </summary>
        public BrowseControl()
        {
            InitializeComponent();
            Loaded += ItemSelectorLoad;
            btnAddSel.Click += MoveSelectedRecords;
            btnRemoveSel.Click += MoveSelectedRecords;
            grdSource.SelectionChanged += GrdSourceSelectionChanged;
            grdSelected.SelectionChanged += GrdSourceSelectionChanged;
            grdSource.MouseDoubleClick += GrdSourceMouseDoubleClick;
            grdSelected.MouseDoubleClick += GrdSourceMouseDoubleClick;
            SizeChanged += BrowseControlSizeChanged;
        }

        /// <summary>
        /// Bound to the radio-button list in InitialiseControl; with exactly one source the list is
        /// hidden.
        /// </summary>
        public List<IItemSource> ItemSources { get; set; }

        public ExitHandler CloseHandler { get; set; }

        /// <summary>
        /// When false, the first resize collapses the chosen-records grid and its rows and switches
        /// the source grid to single-row selection, and OK then depends on a source row being
        /// selected.
        /// </summary>
        public bool IsMultiSelectionAllowed { get; set; }
    
        public BeforeExitDelegate BeforeExitHandler { get; set; }


        /// <summary>
        /// Field metadata for the configurable-columns panel; when it is null or empty the panel
        /// buttons are collapsed.
        /// </summary>
        public IEnumerable<ExtendedBrowseFieldMetadata> FieldList { get; set; }

        #region Private

        /// <summary>
        /// The source grid allows grouping and the chosen grid does not. The chosen grid is bound
        /// only in multi-selection mode, and the button and OK states are refreshed afterwards.
        /// </summary>
        private void SetDisplayColumns()
        {
            SetupGrid(grdSource, _currentItem.SourceData, true);
            if (IsMultiSelectionAllowed)
            {
                SetupGrid(grdSelected, _currentItem.SelectedData, false);
            }
            EnableDisableButtons();
        }

        private void SetupGrid(C1DataGrid grd, object items, bool canUserGroup)
        {
            // ItemsSource is cleared before the columns are rebuilt and set again after, so old
            // data is never bound to the new columns. The items must be an IEnumerable, or the
            // cast throws.
            grd.ItemsSource = null;
            SetDisplayProperties(grd);
            grd.CanUserFilter = true;
            grd.CanUserSort = true;
            grd.ItemsSource = (System.Collections.IEnumerable)items;
            grd.CanUserGroup = canUserGroup;
        }

        private void SetDisplayProperties(C1DataGrid grid)
        {
            C1DataGrid c1dg = grid;
            c1dg.Columns.Clear();
            // Each column uses the same BoundProperty for its binding, sort path and filter path,
            // and every column gets the "d" format.
            foreach (ColumnDetails columnDetails in _currentItem.GetPropertiesToDisplay())
            {
                var dataGridTextColumn1 = new DataGridTextColumn();
                dataGridTextColumn1.Binding = new Binding(columnDetails.BoundProperty);
                dataGridTextColumn1.Format = "d";
                dataGridTextColumn1.SortMemberPath = columnDetails.BoundProperty;
                dataGridTextColumn1.FilterMemberPath = columnDetails.BoundProperty;
                dataGridTextColumn1.Header = columnDetails.Caption;
                // A positive explicit width wins, for example 120 gives a fixed width of 120.
                // Otherwise Auto or Star with a factor of 1 is used, and any other width type
                // keeps the column's default width.
                if (columnDetails.ColumnWidth > 0)
                {
                    dataGridTextColumn1.Width = new DataGridLength(columnDetails.ColumnWidth);
                }
                else
                {
                    switch (columnDetails.ColumnWidthType)
                    {
                        case ColumnDetails.DataGridUnitType.Auto:
                            dataGridTextColumn1.Width = new DataGridLength(1.0, DataGridUnitType.Auto);
                            break;
                        case ColumnDetails.DataGridUnitType.Star:
                            dataGridTextColumn1.Width = new DataGridLength(1.0, DataGridUnitType.Star);
                            break;
                    }
                }
                // Alignments other than the three listed keep the column's default alignment.
                switch (columnDetails.Alignment)
                {
                    case ColumnDetails.HorizontalAlignment.Center:
                        dataGridTextColumn1.HorizontalAlignment = HorizontalAlignment.Center;
                        break;
                    case ColumnDetails.HorizontalAlignment.Right:
                        dataGridTextColumn1.HorizontalAlignment = HorizontalAlignment.Right;
                        break;
                    case ColumnDetails.HorizontalAlignment.Left:
                        dataGridTextColumn1.HorizontalAlignment = HorizontalAlignment.Left;
                        break;
                }
                c1dg.Columns.Add(dataGridTextColumn1);
            }
        }

        /// <summary>
        /// Records that the one-time collapse in SetDisplay has already run.
        /// </summary>
        private bool _isDone = false;

        /// <summary>
        /// Runs on every size change and does nothing in multi-selection mode. The first call
        /// collapses rows 1 and 2. Every call then sets row 0 to ActualHeight minus row 1's height,
        /// which is 0 after the collapse, so a 400-pixel-high control gives row 0 400 pixels.
        /// </summary>
        private void SetDisplay()
        {
            if (IsMultiSelectionAllowed)
                return;
            if (!_isDone)
            {
                grdMain.RowDefinitions[1].Height = new GridLength(0.0);
                grdMain.RowDefinitions[2].Height = new GridLength(0.0);
                grdSource.SelectionMode = DataGridSelectionMode.SingleRow;
                grdSelected.Visibility = Visibility.Collapsed;
            }
            grdMain.RowDefinitions[0].Height = new GridLength(ActualHeight - grdMain.RowDefinitions[1].Height.Value,
                GridUnitType.Pixel);
            _isDone = true;
        }
        /// <summary>
        /// Makes OnRadioButtonLoaded auto-check only the first radio button that loads.
        /// </summary>
        private bool _isLoaded = false;

        private void ItemSelectorLoad(object sender, EventArgs e)
        {
            if (DesignerProperties.GetIsInDesignMode(this))
                return;
            // Sets the element language to the current culture, so bound values are formatted the
            // way the user's culture expects.
            Language = XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.IetfLanguageTag);
            try
            {
                InitialiseControl();
                filterTextBox.Focus();
                filterTextBox.SelectAll();
            }
            catch (Exception ex)
            {
            }
            // The handler is removed before it is added, so repeated Loaded events leave exactly
            // one subscription.
            PreviewKeyDown -= BrowseControl_PreviewKeyDown;
            PreviewKeyDown += BrowseControl_PreviewKeyDown;
        }

        /// <summary>
        /// With no sources the radio list stays unbound. With exactly one source, the list is
        /// hidden and its column is set to zero width, so the grids take the full width.
        /// </summary>
        private void InitialiseControl()
        {
            if (ItemSources == null || ItemSources.Count == 0)
                return;
            displayItems.ItemsSource = ItemSources;
            if (ItemSources.Count != 1)
                return;
            displayItems.Visibility = Visibility.Hidden;
            grdTop.ColumnDefinitions[0].Width = new GridLength(0.0);
        }

        /// <summary>
        /// Shared by both single-move buttons, and the button name decides the direction.
        /// Double-click also calls it, passing the button directly and null event args. Nothing
        /// happens when the grid being moved from has no selected row.
        /// </summary>
        private void MoveSelectedRecords(object sender, EventArgs e)
        {
            Button senderAs = sender as Button;
            bool isFromSourceGrid = senderAs.Name == "btnAddSel";
            var grd = isFromSourceGrid ? grdSource : grdSelected;
            if (grd.SelectedIndex == -1)
                return;
            EnumCopies copiesEnum = isFromSourceGrid ? EnumCopies.AddOne : EnumCopies.RemoveOne;
            CopyData(copiesEnum);
        }

        /// <summary>
        /// Remove-all goes through the current item's MoveAllRecords and then a full rebind.
        /// Add-all first selects every source row, then takes the same CopyData path as moving the
        /// selected rows.
        /// </summary>
        private void MoveAllRecords(object sender, EventArgs e)
        {
            var btnSender = sender as Button;
            var copiesEnum = btnSender.Name == "btnAddAll" ?
                EnumCopies.AddOne : EnumCopies.RemoveOne;
            if (copiesEnum == EnumCopies.RemoveOne)
            {
                _currentItem.MoveAllRecords(copiesEnum);
                RebindGrid();
            }
            else
            {
                GetSelectedRows(copiesEnum);
                CopyData(copiesEnum);
            }
        }

        /// <summary>
        /// Passes the selected items of the grid being moved from to RecordMovementHandler. It then
        /// reloads only the chosen grid and puts back the source grid's selected index captured
        /// beforehand. A full rebind at the end reloads the source grid as well.
        /// </summary>
        private void CopyData(EnumCopies copiesEnum)
        {
            var grdFrom = copiesEnum == EnumCopies.AddOne ? this.grdSource : this.grdSelected;
            _currentItem.RecordMovementHandler(grdFrom.SelectedItems.ToList(), copiesEnum);
            int selectedIndex = grdSource.SelectedIndex;
            RebindGrids(false);
            grdSource.SelectedIndex = selectedIndex;
            RebindGrid();
        }

        /// <summary>
        /// Button states are refreshed both before and after both grids reload.
        /// </summary>
        private void RebindGrid()
        {
            EnableDisableButtons();
            RebindGrids(true);
            EnableDisableButtons();
        }

        /// <summary>
        /// Selects the range from the first row to the last, so the grid must have at least one
        /// row; EnableDisableButtons disables btnAddAll when the source grid is empty.
        /// </summary>
        private void GetSelectedRows(EnumCopies copyFrom)
        {
            var grd = copyFrom == EnumCopies.AddOne ? grdSource : grdSelected;
            grd.Selection.Add(grd.Rows[0], grd.Rows[grd.Rows.Count - 1]);
        }

        /// <summary>
        /// The key handler is detached first, so no keys are handled after closing. The host's
        /// CloseHandler is then called if set, and the result is recorded on the current item.
        /// </summary>
        private void CloseForm(object sender, bool isOk)
        {
            PreviewKeyDown -= BrowseControl_PreviewKeyDown;
            if (CloseHandler != null)
                CloseHandler(isOk);
            _currentItem.IsOk = isOk;
        }

        private void GrdSourceMouseSingleClick(object sender, DataGridSelectionChangedEventArgs e)
        {
        }

        /// <summary>
        /// Clears the chosen data and then copies the source grid's selected rows into it, so the
        /// chosen data holds only the current source selection.
        /// </summary>
        public void SelectSingleRecord()
        {
            _currentItem.SelectedData.Clear();
            CopyData(EnumCopies.AddOne);
        }

        /// <summary>
        /// Also called with null args for the Return key. A double-click on the source grid moves
        /// the rows across in multi mode or closes with OK in single mode. A double-click on the
        /// chosen grid moves the rows back.
        /// </summary>
        private void GrdSourceMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            if (!(sender is C1DataGrid))
                return;
            C1DataGrid c1DataGrid = (C1DataGrid)sender;
            if (c1DataGrid.SelectedIndex == -1)
                return;
            if (c1DataGrid.Name == "grdSource")
            {
                if (IsMultiSelectionAllowed)
                    MoveSelectedRecords(btnAddSel, null);
                else
                    CloseForm(null, true);
            }
            else
                MoveSelectedRecords(btnRemoveSel, null);
        }

        /// <summary>
        /// With reloadAll false only the chosen grid reloads.
        /// </summary>
        private void RebindGrids(bool reloadAll)
        {
            if (reloadAll)
                grdSource.Reload(false);
            grdSelected.Reload(false);
        }

        /// <summary>
        /// In single mode OK follows whether a source row is selected. In multi mode it follows
        /// whether the chosen grid has any rows, whatever is selected in it.
        /// </summary>
        private void EnableDisableButtons()
        {
            btnAddSel.IsEnabled = grdSource.SelectedItems.Count() > 0;
            btnRemoveSel.IsEnabled = grdSelected.SelectedItems.Count() > 0;
            btnAddAll.IsEnabled = grdSource.Rows.Count > 0;
            btnRemoveAll.IsEnabled = grdSelected.Rows.Count > 0;
            if (!IsMultiSelectionAllowed)
            {
                CanExecuteOk?.Invoke(grdSource.SelectedItems.Count() > 0);
                return;
            }
            CanExecuteOk?.Invoke(grdSelected.Rows.Count > 0);
        }

        /// <summary>
        /// Handles keys for the whole control, except keys that come from buttons, which are left
        /// to the button. A fresh KeyDown argument aimed at the source grid's presentation source
        /// is built, so Up and Down can be replayed onto the source grid.
        /// </summary>
        private void BrowseControl_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (e.OriginalSource is Button)
                return;
            KeyEventArgs gridKeyEventArgs = new KeyEventArgs(Keyboard.PrimaryDevice,
                PresentationSource.FromVisual(grdSource), 0, e.Key);
            // Up and Down are always consumed here. They are forwarded only if the source grid
            // already had a selection; otherwise SetSelectedRecord selects row 0, so the first
            // press lands on the first row.
            if (e.Key == Key.Up || e.Key == Key.Down)
            {
                if (SetSelectedRecord())
                {
                    gridKeyEventArgs.RoutedEvent = Keyboard.KeyDownEvent;
                    grdSource.RaiseEvent((RoutedEventArgs)gridKeyEventArgs);
                }
                e.Handled = true;
            }
            else if (e.Key == Key.Escape)
                e.Handled = true;
            else if (e.Key == Key.Return)
            {
                GrdSourceMouseDoubleClick(grdSource, null);
                e.Handled = true;
            }
            else
            {
                // Escape is consumed with no action, and Return acts like a double-click on the
                // source grid. Delete pressed outside the filter box clears the filter; inside the
                // box it is left to the text box.
                if (e.Key != Key.Delete || filterTextBox.IsFocused)
                    return;
                filterTextBox.Text = string.Empty;
                e.Handled = true;
            }
        }

        /// <summary>
        /// Returns true only when the source grid has rows and a selection. With rows but no
        /// selection it selects the first row and returns false. An empty grid also returns false.
        /// </summary>
        private bool SetSelectedRecord()
        {
            if (grdSource.Rows.Count == 0)
                return false;
            if (grdSource.SelectedIndex != -1)
                return true;
            grdSource.SelectedIndex = 0;
            return false;
        }

        #endregion
        private void BrowseControlSizeChanged(object sender, SizeChangedEventArgs e)
        {
            SetDisplay();
        }

        private void grdSource_MouseRightButtonDown(object sender, MouseButtonEventArgs e)
        {
        }

        /// <summary>
        /// Shared by both grids, so every selection change re-evaluates the buttons and OK.
        /// </summary>
        private void GrdSourceSelectionChanged(object sender, DataGridSelectionChangedEventArgs e)
        {
            EnableDisableButtons();
        }

        /// <summary>
        /// The item whose Caption equals the clicked button's Tag becomes current, gets its columns
        /// rebuilt and is marked OK. Every other item is marked OK only if it already has chosen
        /// data.
        /// </summary>
        private void OnItemClick(object sender, RoutedEventArgs e)
        {
            _hasSelectionChanged = false;
            RadioButton senderAs = sender as RadioButton;
            if (!IsFieldsConfigurable())
            {
                this.btnHide.Visibility = System.Windows.Visibility.Collapsed;
                this.btnShow.Visibility = System.Windows.Visibility.Collapsed;
            }
            foreach (IItemSource item in ItemSources)
            {
                if ((string)senderAs.Tag == item.Caption)
                {
                    _currentItem = item;
                    SetDisplayColumns();
                    item.IsOk = true;
                }
                else
                    item.IsOk = item.SelectedData.Count > 0;
            }
        }

        /// <summary>
        /// Applies only when the item's caption matches the radio list's current item. The source
        /// grid is rebound to item.Items and the chosen grid to SelectedData, without rebuilding
        /// the columns. For any other item only the OK flag is updated.
        /// </summary>
        public void RefreshData(IItemSource item)
        {
            if (((IItemSource)displayItems.Items.CurrentItem).Caption == item.Caption)
            {
                _currentItem = item;
                grdSource.ItemsSource = null;
                grdSource.ItemsSource = item.Items;
                grdSelected.ItemsSource = item.SelectedData;
                RebindGrid();
                item.IsOk = true;
            }
            else
                item.IsOk = item.SelectedData.Count > 0;
        }

        /// <summary>
        /// Clears both grids, switches the current item and rebuilds the columns. It is the refresh
        /// handler passed with VisibleFieldListChanged.
        /// </summary>
        public void RefreshOnSelectionChanged(IItemSource item)
        {
            grdSelected.ItemsSource = null;
            grdSource.ItemsSource = null;
            _currentItem = item;
            SetDisplayColumns();
        }

        /// <summary>
        /// Checks the first radio button to load and raises a click on it, so the first source is
        /// shown as if the user had clicked it.
        /// </summary>
        private void OnRadioButtonLoaded(object sender, RoutedEventArgs e)
        {
            if (_isLoaded)
                return;
            _isLoaded = true;
            (sender as RadioButton).IsChecked = true;
            (sender as RadioButton).RaiseEvent(new RoutedEventArgs(ButtonBase.ClickEvent));
        }

        private void filterTextBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            // Only the source grid is filtered by the text; the chosen grid is not.
            C1FullTextSearchBehavior.GetFullTextSearchBehavior(grdSource).Filter = filterTextBox.Text;
        }

        private void OnClear(object sender, RoutedEventArgs e)
        {
            filterTextBox.Text = string.Empty;
        }

        private void btnRightMenuHide_Click(object sender, RoutedEventArgs e)
        {
            ShowHideMenu("HideFields", false);
        }

        private void btnRightMenuShow_Click(object sender, RoutedEventArgs e)
        {
            ShowHideMenu("ShowFields", true);
        }

        /// <summary>
        /// Plays the named storyboard from Resources on the right panel. On show, the tree border
        /// becomes visible at once; on hide, it is hidden only when the animation completes.
        /// </summary>
        private void ShowHideMenu(string storyBoard, bool show)
        {
            var hideStory = (Storyboard)Resources[storyBoard];
            hideStory.Completed += (s, e) =>
            {
                if (!show)
                {
                    this.trvBorder.Visibility = System.Windows.Visibility.Hidden;
                }
            };

            hideStory.Begin(pnlRightMenu);

            // Showing rebuilds the tree items from ConvertToCategory each time.
            if (show)
            {
                this.btnShow.Visibility = System.Windows.Visibility.Hidden;
                this.btnHide.Visibility = System.Windows.Visibility.Visible;
                this.trvFields.ItemsSource = null;
                this.trvFields.ItemsSource = ConvertToCategory();
                this.trvBorder.Visibility = System.Windows.Visibility.Visible;
            }
            else
            {
                this.btnShow.Visibility = System.Windows.Visibility.Visible;
                this.btnHide.Visibility = System.Windows.Visibility.Hidden;
                if (this._hasSelectionChanged)
                {
                    // Collects the visible leaf fields: top-level visible non-category fields plus
                    // the visible non-category children of categories, one level deep. These are
                    // read from the tree items, because categorised entries there are copies.
                    var fieldList = this.trvFields.ItemsSource as List<ExtendedBrowseFieldMetadata>;
                    var flatFields = fieldList.Where(f => f.IsVisible && !f.IsCategory).ToList();
                    flatFields.AddRange(fieldList
                    .Where(f => f.IsCategory)
                        .SelectMany(f => f.Children)
                        .Where(x => x.IsVisible && !x.IsCategory));

                    this.VisibleFieldListChanged?.Invoke(this.GetOrderedList(flatFields), this.RefreshOnSelectionChanged);
                }
            }
        }

        private void OnFieldSelected(object sender, RoutedEventArgs e)
        {
            // Looks up the field by name in FieldList and sets its visibility, so a change made on
            // a copied tree child is written back to the original entry.
            var checkBox = sender as CheckBox;
            var field = checkBox.DataContext as ExtendedBrowseFieldMetadata;
            var fieldList = this.FieldList.FirstOrDefault(f => f.Name == field.Name);
            fieldList.IsVisible = checkBox.IsChecked.Value;            
        }

        private void CheckBox_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            var checkBox = sender as CheckBox;
            // Checkboxes for mandatory fields are disabled, so those fields cannot be hidden.
            if(checkBox.DataContext!=null)
            {
                var field = (ExtendedBrowseFieldMetadata)checkBox.DataContext;
                if(field.FieldMetaData.IsMandatory)
                {
                    checkBox.IsEnabled = false;
                }
            }
        }

        /// <summary>
        /// Built once on the first show and reused afterwards.
        /// </summary>
        private List<ExtendedBrowseFieldMetadata> _fieldsForTreeview;

        /// <summary>
        /// Fields with a null or whitespace category are added directly as top-level entries. Each
        /// named category becomes one category node whose children are new copies built from the
        /// field metadata, carrying their current visibility. Each call returns a new list sorted
        /// by Category.
        /// </summary>
        private List<ExtendedBrowseFieldMetadata> ConvertToCategory()
        {
            if (_fieldsForTreeview == null)
            {
                _fieldsForTreeview = new List<ExtendedBrowseFieldMetadata>();
                foreach (var category in this.FieldList.GroupBy(x => x.FieldMetaData.Category))
                {
                    if(string.IsNullOrWhiteSpace(category.Key) )
                    {
                        foreach (var field in category)
                        {
                            this._fieldsForTreeview.Add(field);
                        }
                    }
                    else
                    {
                        var categoryField = new ExtendedBrowseFieldMetadata(category.Key);
                        foreach (var field in category)
                        {
                            var child = new ExtendedBrowseFieldMetadata(field.FieldMetaData);
                            child.IsVisible = field.IsVisible;
                            categoryField.Children.Add(child);
                        }

                        this._fieldsForTreeview.Add(categoryField);
                    }
                }
            }
            return this._fieldsForTreeview.OrderBy(f => f.Category).ToList();
        }

        private void OnChecked(object sender, RoutedEventArgs e)
        {
            // Marks the panel as changed, so hiding it raises VisibleFieldListChanged.
            this._hasSelectionChanged = true;
            var checkBox = sender as CheckBox;
            var field = (checkBox.DataContext as ExtendedBrowseFieldMetadata);
            if (field != null)
            {
                field.IsItemSelected = true;
            }
        }

        private void GrdSource_ColumnReordered(object sender, DataGridColumnEventArgs e)
        {
            if (IsFieldsConfigurable())
            {
                // Collects the FieldList entries whose Name matches a column name, in the order of
                // the grid's Columns collection, and stamps their display orders before raising
                // OrderChanged.
                var orderedColumns = this.grdSource.Columns
                    .SelectMany(c => this.FieldList.Where(f => f.Name == c.Name)).ToList();
                this.OrderChanged?.Invoke(this.GetOrderedList(orderedColumns));
            }
        }

        /// <summary>
        /// Maps each source column name to its DisplayIndex, so column names must be unique or
        /// ToDictionary throws. A field on a column at DisplayIndex 2 gets DisplayOrder 2, and a
        /// field with no column gets 1000. The same list is changed in place and returned.
        /// </summary>
        private List<ExtendedBrowseFieldMetadata> GetOrderedList(List<ExtendedBrowseFieldMetadata> fields)
        {
            Dictionary<string, int> dict = new Dictionary<string, int>();
            dict = this.grdSource.Columns.ToDictionary(c => c.Name, c => c.DisplayIndex);

            foreach (var item in fields)
            {
                if (dict.ContainsKey(item.Name))
                {
                    item.FieldMetaData.DisplayOrder = dict[item.Name];
                }
                else
                {
                    item.FieldMetaData.DisplayOrder = 1000;
                }
            }

            return fields;
        }

        /// <summary>
        /// True only when FieldList is non-null and holds at least one entry.
        /// </summary>
        private bool IsFieldsConfigurable()
        {
            return FieldList != null && FieldList.Count() > 0;
        }
    }
}
