// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Common.Data - keys and filter operators.
using System;

namespace Sage.Common.Data
{
    /// <summary>A record key; 0 means no record.</summary>
    [Serializable]
    public partial class DbKey : IComparable
    {
        public static readonly DbKey Null = new DbKey(0L);

        public DbKey(long value) { Value = value; }
        public DbKey(int value) : this((long)value) { }
        public DbKey(object value) : this(ToLong(value)) { }

        public long Value { get; }
        public bool IsNull => Value == 0;

        public int ToInt() => (int)Value;
        public long ToInt64(IFormatProvider provider) => Value;
        public short ToInt16(IFormatProvider provider) => (short)Value;
        public long ToLong() => Value;

        internal static long ToLong(object value)
        {
            switch (value)
            {
                case null: return 0;
                case DBNull _: return 0;
                case DbKey k: return k.Value;
                case string s: return string.IsNullOrWhiteSpace(s) ? 0 : long.Parse(s.Trim());
                default: return Convert.ToInt64(value);
            }
        }

        public static implicit operator DbKey(long value) => new DbKey(value);
        public static implicit operator DbKey(int value) => new DbKey(value);
        public static implicit operator long(DbKey key) => key?.Value ?? 0;
        public static explicit operator int(DbKey key) => (int)(key?.Value ?? 0);

        public static bool operator ==(DbKey a, DbKey b) => a is null ? b is null : !(b is null) && a.Value == b.Value;
        public static bool operator !=(DbKey a, DbKey b) => !(a == b);

        public override bool Equals(object obj) => obj is DbKey k ? k.Value == Value : obj != null && !(obj is string) && IsNumber(obj) && Convert.ToInt64(obj) == Value;
        public override int GetHashCode() => Value.GetHashCode();
        public override string ToString() => Value.ToString();
        public int CompareTo(object obj) => Value.CompareTo(ToLong(obj));

        private static bool IsNumber(object o) => o is long || o is int || o is short || o is decimal || o is double;
    }

    public enum FilterOperator
    {
        Equal = 0, Equals = 0,
        NotEqual = 1, NotEquals = 1, NotEqualTo = 1, IsNotEqualTo = 1, DoesNotEqual = 1,
        GreaterThan = 2,
        GreaterThanOrEqualTo = 3,
        LessThan = 4,
        LessThanOrEquals = 5,
        Like = 6,
        NotLike = 7,
    }

    public enum LogicalOperator { And = 0, Or = 1 }

    public enum JoinType { Inner = 0, InnerJoin = 0, Left = 1, LeftJoin = 1, LeftOuterJoin = 1 }
}
