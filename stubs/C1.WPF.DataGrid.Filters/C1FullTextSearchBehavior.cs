// Stand-in for ComponentOne's C1.WPF.DataGrid.Filters.C1FullTextSearchBehavior (not to be had):
// attached to a grid, its Filter keeps the rows whose shown columns contain the text (any case).
// Only compiled here: WPF does not run under Mono. Own code, written from the program's calls.
using System;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.componentone.com/winfx/2006/xaml", "C1.WPF.DataGrid.Filters")]

namespace C1.WPF.DataGrid.Filters
{
    public partial class C1FullTextSearchBehavior : DependencyObject
    {
        public static readonly DependencyProperty FullTextSearchBehaviorProperty = DependencyProperty.RegisterAttached(
            "FullTextSearchBehavior", typeof(C1FullTextSearchBehavior), typeof(C1FullTextSearchBehavior),
            new PropertyMetadata(null, (d, e) => { if (e.NewValue is C1FullTextSearchBehavior b) b._grid = d as C1DataGrid; }));

        public static readonly DependencyProperty FilterProperty = DependencyProperty.Register(
            nameof(Filter), typeof(string), typeof(C1FullTextSearchBehavior),
            new PropertyMetadata(null, (d, e) => ((C1FullTextSearchBehavior)d).Apply()));

        private C1DataGrid _grid;

        public static C1FullTextSearchBehavior GetFullTextSearchBehavior(DependencyObject grid)
        {
            return (C1FullTextSearchBehavior)grid.GetValue(FullTextSearchBehaviorProperty);
        }

        public static void SetFullTextSearchBehavior(DependencyObject grid, C1FullTextSearchBehavior value)
        {
            grid.SetValue(FullTextSearchBehaviorProperty, value);
        }

        public string Filter
        {
            get { return (string)GetValue(FilterProperty); }
            set { SetValue(FilterProperty, value); }
        }

        private void Apply()
        {
            if (_grid?.ItemsSource == null)
                return;
            var view = CollectionViewSource.GetDefaultView(_grid.ItemsSource);
            view.Filter = string.IsNullOrEmpty(Filter) ? null : (Predicate<object>)Matches;
            _grid.OnFilterChanged();
        }

        private bool Matches(object item)
        {
            return _grid.Columns.Select(c => c.FilterMemberPath ?? (c as DataGridBoundColumn)?.Binding?.Path?.Path)
                .Where(path => !string.IsNullOrEmpty(path))
                .Select(path => item.GetType().GetProperty(path)?.GetValue(item))
                .Any(value => value != null && value.ToString().IndexOf(Filter, StringComparison.CurrentCultureIgnoreCase) >= 0);
        }
    }
}
