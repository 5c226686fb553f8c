using System;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// Applied to records which conatin a transaction date.  This provides a
    /// generic way to get the transaction date if required, for example when
    /// a number of different record types need to be used.
    /// </summary>
    public interface ITransactionDate
    {
        /// <summary>
        /// Nullable, so callers must handle records that have no transaction date set.
        /// </summary>
        DateTime? TransactionDate { get; set; }
    }
}
