using System.Collections;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using C1.WPF;
using C1.WPF.DataGrid;

namespace Prilelia.Wpf.UserControls
{
    /// <summary>
    /// Drop-down whose header is a text box and whose content is a grid of records; picking a row
    /// writes its display property into the box, sets SelectedItem and closes the drop-down. The
    /// columns are added by the derived combos; with no DisplayMember the first text column's
    /// binding path is shown.
    /// </summary>
    public class WPFMultiColumnCombo : C1DropDown
    {
        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register(
            nameof(ItemsSource), typeof(IEnumerable), typeof(WPFMultiColumnCombo),
            new PropertyMetadata(null, (d, e) => ((WPFMultiColumnCombo)d).ColumnGrid.ItemsSource = (IEnumerable)e.NewValue));

        public static readonly DependencyProperty SelectedItemProperty = DependencyProperty.Register(
            nameof(SelectedItem), typeof(object), typeof(WPFMultiColumnCombo),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        protected readonly C1DataGrid ColumnGrid;

        private readonly TextBox _txtKey = new TextBox
        {
            Name = "HeaderText",
            BorderBrush = Brushes.DarkGray,
            BorderThickness = new Thickness(1),
            HorizontalAlignment = HorizontalAlignment.Stretch,
            VerticalContentAlignment = VerticalAlignment.Center
        };

        public WPFMultiColumnCombo()
        {
            Header = _txtKey;
            ColumnGrid = new C1DataGrid
            {
                Name = "ColumnGrid",
                AutoGenerateColumns = false,
                SelectionMode = C1.WPF.DataGrid.DataGridSelectionMode.SingleRow,
                CanUserAddRows = false,
                CanUserEditRows = false,
                IsReadOnly = false,
                HeadersVisibility = DataGridHeadersVisibility.Column
            };
            ColumnGrid.SelectionChanged += ColumnGrid_SelectionChanged;
            DropDownDirection = DropDownDirection.ForceBelow;
            AutoClose = true;
            HorizontalAlignment = HorizontalAlignment.Left;
            Content = ColumnGrid;
        }

        /// <summary>The property of the row shown in the box once it is picked.</summary>
        protected string DisplayMember { get; set; }

        protected DataGridColumnCollection Columns => ColumnGrid.Columns;

        public IEnumerable ItemsSource
        {
            get => (IEnumerable)GetValue(ItemsSourceProperty);
            set => SetValue(ItemsSourceProperty, value);
        }

        public object SelectedItem
        {
            get => GetValue(SelectedItemProperty);
            set => SetValue(SelectedItemProperty, value);
        }

        /// <summary>When false the box only shows the picked row.</summary>
        public bool IsEditable
        {
            get => !_txtKey.IsReadOnly;
            set => _txtKey.IsReadOnly = !value;
        }

        /// <summary>The text in the box, trailing spaces removed.</summary>
        public string SelectedValue => _txtKey.Text.TrimEnd();

        private void ColumnGrid_SelectionChanged(object sender, DataGridSelectionChangedEventArgs e)
        {
            var item = ColumnGrid.SelectedItem;
            if (item == null)
            {
                return;
            }
            var displayProp = DisplayMember;
            if (string.IsNullOrWhiteSpace(displayProp) && Columns.Count > 0 && Columns[0] is C1.WPF.DataGrid.DataGridTextColumn textColumn)
            {
                displayProp = textColumn.Binding.Path.Path;
            }
            var prop = string.IsNullOrWhiteSpace(displayProp) ? null : item.GetType().GetProperty(displayProp);
            _txtKey.Text = prop?.GetValue(item, null)?.ToString() ?? string.Empty;
            SelectedItem = item;
            IsDropDownOpen = false;
        }
    }
}
