// Stand-in for Spring.NET (Spring.Data): the data access exceptions of Spring.Dao and Spring.Data
// that the program throws, derives from or catches.
using System;

namespace Spring.Dao
{
    /// <summary>Base of the errors of data access code, whatever the database.</summary>
    [Serializable]
    public abstract partial class DataAccessException : ApplicationException
    {
        protected DataAccessException() { }
        protected DataAccessException(string message) : base(message) { }
        protected DataAccessException(string message, Exception rootCause) : base(message, rootCause) { }
    }

    /// <summary>A change failed because another one got there first.</summary>
    [Serializable]
    public partial class ConcurrencyFailureException : DataAccessException
    {
        public ConcurrencyFailureException() { }
        public ConcurrencyFailureException(string message) : base(message) { }
        public ConcurrencyFailureException(string message, Exception rootCause) : base(message, rootCause) { }
    }

    /// <summary>A change broke a key or constraint of the database.</summary>
    [Serializable]
    public partial class DataIntegrityViolationException : DataAccessException
    {
        public DataIntegrityViolationException(string message) : base(message) { }
        public DataIntegrityViolationException(string message, Exception rootCause) : base(message, rootCause) { }
    }

    /// <summary>A query expected to give a number of rows gave another.</summary>
    [Serializable]
    public partial class IncorrectResultSizeDataAccessException : DataAccessException
    {
        public IncorrectResultSizeDataAccessException(int expectedSize, int actualSize)
            : base("Incorrect result size: expected " + expectedSize + ", actual " + actualSize)
        {
            ExpectedSize = expectedSize;
            ActualSize = actualSize;
        }

        public int ExpectedSize { get; }
        public int ActualSize { get; }
    }

    /// <summary>A query expected to give one row gave none.</summary>
    [Serializable]
    public partial class EmptyResultDataAccessException : IncorrectResultSizeDataAccessException
    {
        public EmptyResultDataAccessException(int expectedSize) : base(expectedSize, 0) { }
    }

    /// <summary>A database error that has no more specific class here.</summary>
    [Serializable]
    public partial class UncategorizedDataAccessException : DataAccessException
    {
        public UncategorizedDataAccessException(string message, Exception rootCause) : base(message, rootCause) { }
    }

    [Serializable]
    public partial class CannotGetAdoConnectionException : DataAccessException
    {
        public CannotGetAdoConnectionException(string message, Exception rootCause) : base(message, rootCause) { }
    }
}

namespace Spring.Data
{
    /// <summary>An insert or update gave a key that already exists.</summary>
    [Serializable]
    public partial class DuplicateKeyException : Spring.Dao.DataIntegrityViolationException
    {
        public DuplicateKeyException(string message) : base(message) { }
        public DuplicateKeyException(string message, Exception rootCause) : base(message, rootCause) { }
    }

    /// <summary>An ADO.NET error of a statement, with the statement and the database's error code.</summary>
    [Serializable]
    public partial class UncategorizedAdoException : Spring.Dao.UncategorizedDataAccessException
    {
        public UncategorizedAdoException(string task, string sql, string errorCode, Exception rootCause)
            : base(task + "; uncategorized error for SQL [" + sql + "]; error code [" + errorCode + "]; " + rootCause.Message, rootCause)
        {
            Sql = sql;
            ErrorCode = errorCode;
        }

        public string Sql { get; }
        public string ErrorCode { get; }
    }
}
