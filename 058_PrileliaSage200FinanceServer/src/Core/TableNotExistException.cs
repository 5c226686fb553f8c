using System;

namespace Prilelia.Sage200.Finance.Server.Core
{
    /// <summary>
    /// DAO layer exception thrown when no table exist.
    /// </summary>
    public class TableNotExistException : Exception
    {
        /// <summary>
        /// The message includes the table name given.
        /// </summary>
        public TableNotExistException(string tableName) : base($"Table '{tableName}' does not exist.") { }
    }
}
