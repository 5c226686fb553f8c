// Stand-in for Spring.NET (Spring.Data): Spring.Data.Support data reader wrapper that maps database
// nulls to defaults (null for objects and strings read by name, "" for strings read by position,
// 0, false, DateTime.MinValue), so row mappers need no DBNull checks.
using System;
using System.Data;

namespace Spring.Data
{
    /// <summary>A reader that wraps the reader of a query; AdoTemplate sets WrappedReader.</summary>
    public partial interface IDataReaderWrapper : IDataReader
    {
        IDataReader WrappedReader { get; set; }
    }
}

namespace Spring.Data.Support
{
    public partial class NullMappingDataReader : IDataReaderWrapper
    {
        private IDataReader _reader;

        public NullMappingDataReader() { }

        public NullMappingDataReader(IDataReader dataReader) { _reader = dataReader; }

        public IDataReader WrappedReader
        {
            get => _reader;
            set => _reader = value;
        }

        public virtual object this[string name]
        {
            get
            {
                object value = _reader[name];
                return value is DBNull ? null : value;
            }
        }

        public virtual object this[int i]
        {
            get
            {
                object value = _reader[i];
                return value is DBNull ? null : value;
            }
        }

        public int Depth => _reader.Depth;
        public bool IsClosed => _reader.IsClosed;
        public int RecordsAffected => _reader.RecordsAffected;
        public int FieldCount => _reader.FieldCount;

        public void Close() => _reader.Close();
        public DataTable GetSchemaTable() => _reader.GetSchemaTable();
        public bool NextResult() => _reader.NextResult();
        public bool Read() => _reader.Read();
        public void Dispose() => _reader.Dispose();

        public virtual bool GetBoolean(int i) => !IsDBNull(i) && Convert.ToBoolean(_reader.GetValue(i));
        public virtual byte GetByte(int i) => IsDBNull(i) ? (byte)0 : _reader.GetByte(i);

        public virtual long GetBytes(int i, long fieldOffset, byte[] buffer, int bufferoffset, int length)
            => IsDBNull(i) ? 0 : _reader.GetBytes(i, fieldOffset, buffer, bufferoffset, length);

        public virtual char GetChar(int i) => IsDBNull(i) ? '\0' : _reader.GetChar(i);

        public virtual long GetChars(int i, long fieldoffset, char[] buffer, int bufferoffset, int length)
            => IsDBNull(i) ? 0 : _reader.GetChars(i, fieldoffset, buffer, bufferoffset, length);

        public IDataReader GetData(int i) => _reader.GetData(i);
        public string GetDataTypeName(int i) => _reader.GetDataTypeName(i);
        public virtual DateTime GetDateTime(int i) => IsDBNull(i) ? DateTime.MinValue : Convert.ToDateTime(_reader.GetValue(i));
        public virtual decimal GetDecimal(int i) => IsDBNull(i) ? 0m : Convert.ToDecimal(_reader.GetValue(i));
        public virtual double GetDouble(int i) => IsDBNull(i) ? 0d : Convert.ToDouble(_reader.GetValue(i));
        public Type GetFieldType(int i) => _reader.GetFieldType(i);
        public virtual float GetFloat(int i) => IsDBNull(i) ? 0f : Convert.ToSingle(_reader.GetValue(i));
        public virtual Guid GetGuid(int i) => IsDBNull(i) ? Guid.Empty : _reader.GetGuid(i);
        public virtual short GetInt16(int i) => IsDBNull(i) ? (short)0 : Convert.ToInt16(_reader.GetValue(i));
        public virtual int GetInt32(int i) => IsDBNull(i) ? 0 : Convert.ToInt32(_reader.GetValue(i));
        public virtual long GetInt64(int i) => IsDBNull(i) ? 0L : Convert.ToInt64(_reader.GetValue(i));
        public string GetName(int i) => _reader.GetName(i);
        public int GetOrdinal(string name) => _reader.GetOrdinal(name);
        public virtual string GetString(int i) => IsDBNull(i) ? string.Empty : Convert.ToString(_reader.GetValue(i));
        public virtual object GetValue(int i) => IsDBNull(i) ? null : _reader.GetValue(i);
        public int GetValues(object[] values) => _reader.GetValues(values);
        public bool IsDBNull(int i) => _reader.IsDBNull(i);
    }
}
