// Stand-in for the Sage 200 SDK (not the real SDK): Sage.ObjectStore queries - filters, sorts,
// joins and columns, applied by the stand-in to the rows of its in-memory tables.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Sage.Common.Data;
using Sage.Common.Expressions;

namespace Sage.ObjectStore
{
    public enum AllowPagingType
    {
        AllowAll = 0, AllRecords = 0, NoPaging = 0, None = 0, False = 0, FALSE = 0, WithoutTableVariable = 0,
        Limited = 1,
    }

    /// <summary>One condition on a column (or on "[Table].[Column]" of a joined table).</summary>
    public partial class Filter
    {
        public Filter() { }
        public Filter(string name, object value) : this(name, FilterOperator.Equal, value) { }
        public Filter(Field field, FilterOperator op, object value) : this(field?.Name, op, value) { }
        public Filter(Field field, object value) : this(field?.Name, FilterOperator.Equal, value) { }
        public Filter(string name, FilterOperator op, object value)
        {
            Name = name;
            Operator = op;
            Value = value;
        }

        public string Name { get; set; }
        public object Value { get; set; }
        public FilterOperator Operator { get; set; }
        public LogicalOperator LogicalOperator { get; set; }

        public FilterOperator FilterOperator
        {
            get => Operator;
            set => Operator = value;
        }

        /// <summary>False when Value names another column to compare with.</summary>
        public bool BoundParameter { get; set; } = true;

        /// <summary>
        /// Each filter is tested here against in-memory row values read through the given function,
        /// unlike the Sage 200 SDK, where filters become part of a database query, so matching in
        /// this stub follows Values.Compare and the regex below rather than the database's
        /// collation and NULL handling.
        /// </summary>
        internal virtual bool Matches(Func<string, object> read)
        {
            var actual = read(Name);
            var value = BoundParameter ? Value : read(Convert.ToString(Value));
            var cmp = Values.Compare(actual, value);
            switch (Operator)
            {
                case FilterOperator.Equal: return cmp == 0;
                case FilterOperator.NotEqual: return cmp != 0;
                case FilterOperator.GreaterThan: return cmp > 0;
                case FilterOperator.GreaterThanOrEqualTo: return cmp >= 0;
                case FilterOperator.LessThan: return cmp < 0;
                case FilterOperator.LessThanOrEquals: return cmp <= 0;
                case FilterOperator.Like: return Like(actual, value);
                case FilterOperator.NotLike: return !Like(actual, value);
            }
            return false;
        }

        private static bool Like(object actual, object pattern)
        {
            // SQL's % and _ become regex wildcards and every other character is matched literally
            // and without regard to case, whereas SQL Server LIKE also reads [ ] as a character
            // set.
            var p = "^" + System.Text.RegularExpressions.Regex.Escape(Convert.ToString(pattern) ?? "").Replace("%", ".*").Replace("_", ".") + "$";
            return System.Text.RegularExpressions.Regex.IsMatch(Convert.ToString(actual) ?? "", p, System.Text.RegularExpressions.RegexOptions.IgnoreCase);
        }
    }

    /// <summary>A column matched against a list of values.</summary>
    public partial class InFilter : Filter
    {
        public object[] Values { get; set; }
        public InOperator InOperator { get; set; }

        public static InFilter CreateNew(string name, InOperator op, IEnumerable values) =>
            new InFilter { Name = name, InOperator = op, Values = values?.Cast<object>().ToArray() ?? new object[0] };

        internal override bool Matches(Func<string, object> read)
        {
            var actual = read(Name);
            if (InOperator == InOperator.Contains)
                return Values.Any(v => Convert.ToString(actual)?.IndexOf(Convert.ToString(v) ?? "", StringComparison.OrdinalIgnoreCase) >= 0);
            return Values.Any(v => ObjectStore.Values.Compare(actual, v) == 0);
        }
    }

    /// <summary>A group of filters joined by its logical operator; a group can hold groups.</summary>
    public partial class Filters : IEnumerable
    {
        private readonly List<object> _items = new List<object>();
        internal Action Changed;

        public LogicalOperator LogicalOperator { get; set; }

        public void Add(Filter filter) { _items.Add(filter); Changed?.Invoke(); }
        public void Add(object filter) { if (filter is Filters fs) Add(fs); else Add((Filter)filter); }
        public void Add(Filters filters) { _items.Add(filters); Changed?.Invoke(); }
        public void Remove(Filter filter) { _items.Remove(filter); Changed?.Invoke(); }
        public void Clear() { _items.Clear(); Changed?.Invoke(); }
        public int Count => _items.Count;
        public object this[int index] => _items[index];
        public IEnumerator GetEnumerator() => _items.GetEnumerator();

        internal bool Matches(Func<string, object> read)
        {
            if (_items.Count == 0) return true;
            Func<object, bool> one = i => i is Filter f ? f.Matches(read) : ((Filters)i).Matches(read);
            return LogicalOperator == LogicalOperator.Or ? _items.Any(one) : _items.All(one);
        }
    }

    public partial class Sort
    {
        public Sort() { }
        public Sort(string name) : this(name, true) { }
        public Sort(string name, bool ascending) { Name = name; Ascending = ascending; }
        public string Name { get; set; }
        public bool Ascending { get; set; }
    }

    public partial class Sorts : List<Sort>
    {
    }

    /// <summary>Joins a table to the query: rows of ToTable whose ToColumn equals FromColumn of
    /// the FromTable row.</summary>
    public partial class Join
    {
        public Join() { }
        public Join(string fromTable, string toTable, string fromColumn, string toColumn)
        {
            FromTable = fromTable; ToTable = toTable; FromColumn = fromColumn; ToColumn = toColumn;
        }
        public string FromTable { get; set; }
        public string ToTable { get; set; }
        public string FromColumn { get; set; }
        public string ToColumn { get; set; }
        public JoinType Type { get; set; }
        public Filters Filters { get; } = new Filters();
    }

    public partial class Joins : List<Join>
    {
    }

    public partial class Column
    {
        public Column() { }
        public Column(string name) { Name = name; }
        public Column(Field field) { Name = field?.Name; }
        public string Name { get; set; }
    }

    public partial class Columns : List<Column>
    {
    }

    public partial class Query
    {
        private PersistentObjectCollection _collection;

        public Query()
        {
            Filters.Changed = () => _collection?.Reset();
        }

        internal Query(PersistentObjectCollection collection) : this() { _collection = collection; }

        public Filters Filters { get; } = new Filters();
        public Sorts Sorts { get; } = new Sorts();
        public Joins Joins { get; } = new Joins();
        public Columns Columns { get; } = new Columns();
        public PersistentObject Owner { get; set; }
        public AllowPagingType AllowPaging { get; set; }
        public int PageSize { get; set; }

        /// <summary>Runs the query again on the collection it belongs to.</summary>
        public void Find()
        {
            _collection?.Reset();
            _collection?.Load();
        }
    }
}
