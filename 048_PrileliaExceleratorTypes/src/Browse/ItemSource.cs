/*
 * Holds the list a browse shows and two working lists built from it. SourceData is a copy of
 * Items, made each time Items is set to a non-null list, and SelectedData holds the picks. Record
 * moves shift items between the two working lists while Items is only read, so MoveAllRecords can
 * rebuild either side from it. Columns come from PropertiesToDisplay, which is filled by
 * reflection when the caller gave none.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Types.Browse
{

    public class ItemSource<T> : IItemSource
    {
        IList _items;

        private readonly List<T> _selectedItems = new List<T>();

        public string Caption { get; set; }

        public IList Items
        {
            get => _items;
            set
            {
                _items = value;

                // Setting Items to null keeps the previous SourceData. The casts to List<T>
                // elsewhere rely on SourceData being the List<T> that CreateCopy returns.
                if (value != null)
                {
                    SourceData = CreateCopy();
                }
            }
        }

        public List<ColumnDetails> PropertiesToDisplay { get; set; } = new List<ColumnDetails>();

        public IList SourceData { get; set; }
        public IList SelectedData => _selectedItems;
        public bool IsOk { get; set; }
        public bool RemoveOnSelected { get; set; }

        public void OnExit(bool value)
        {
            IsOk = value;
        }

        internal void AddToSelected(List<int> selectedRecordsIndex, EnumCopies copiesEnum)
        {
            MoveRecords(selectedRecordsIndex, (List<T>) SourceData, (List<T>) SelectedData);
        }

        public List<ColumnDetails> GetPropertiesToDisplay()
        {
            if (PropertiesToDisplay.Count == 0)
            {
                foreach (var prop in typeof(T).GetProperties())
                {
                    // Only strings and value types become columns, and value types include enums,
                    // DateTime and nullable types. Any other reference-typed property is skipped.
                    if (prop.PropertyType.IsValueType || prop.PropertyType.Equals(typeof(string)))
                    {
                        PropertiesToDisplay.Add(new ColumnDetails(prop.Name));
                    }
                }
            }

            return PropertiesToDisplay;
        }

        public void MoveAllRecords(EnumCopies copiesEnum)
        {
            switch (copiesEnum)
            {
                // Both cases refill from Items, not from the working lists, so items earlier
                // removed from SourceData come back. Items must be set, or the loop throws.
                case EnumCopies.FromTo:
                    _selectedItems.Clear();
                    foreach (T item in _items)
                    {
                        _selectedItems.Add(item);
                    }

                    SourceData.Clear();
                    break;
                case EnumCopies.ToFrom:
                    SourceData.Clear();
                    foreach (T item in _items)
                    {
                        SourceData.Add(item);
                    }

                    _selectedItems.Clear();
                    break;
            }
        }

        private List<T> CreateCopy()
        {
            // Building a T[] sized to Items and copying into it gives SourceData its own list, so
            // adding and removing there leaves Items untouched. An element that is not a T makes
            // CopyTo throw.
            var copyArray = Array.CreateInstance(typeof(T), _items.Count);
            _items.CopyTo(copyArray, 0);
            return new List<T>((T[])copyArray);
        }

        private void MoveRecords(List<int> rowsIndex, List<T> source, List<T> destination)
        {
            if (rowsIndex == null || rowsIndex.Count == 0)
                return;

            // Indexes address SourceData as it stands, and the items are copied, not removed. An
            // index outside SourceData throws.
            destination.AddRange(from index in rowsIndex select source[index]);
        }

        public void RecordMovementHandler(List<object> values, EnumCopies copiesEnum)
        {
            if (copiesEnum == EnumCopies.FromTo)
            {
                MoveItems(values, (List<T>)SourceData, (List<T>)SelectedData, RemoveOnSelected);
            }
            else
            {
                // Moving back always removes from SelectedData. A forward move removes from
                // SourceData only when RemoveOnSelected is true.
                MoveItems(values, (List<T>)SelectedData, (List<T>)SourceData, true);
            }
        }

        private void MoveItems(List<object> values, List<T> source, List<T> destination, bool removeSelected)
        {
            foreach (T item in values)
            {
                // Values not found by Equals in source are skipped. Example: values [a, a] and
                // source [a, b] with removal give destination [a] and source [b], because the
                // second a is no longer found. Without removal, destination gets a twice.
                if (!source.Contains(item))
                {
                    continue;
                }
                destination.Add((T)item);
                if (removeSelected)
                {
                    source.Remove((T)item);
                }
            }
        }
    }
}
