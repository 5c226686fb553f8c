using System.Collections.Generic;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.TradeLedger;
using Sage.Common.Data;

namespace Prilelia.Sage200.Finance.Server.LedgerInvoice
{
    /// <summary>
    /// Trading ledger transactions returned as DTOs.
    /// </summary>
    public interface ILedgerInvoiceSDAO : ISageBaseDAO
    {
        /// <summary>
        /// This method will provide list of transaction records by applying conditional filters enclosed in dataArgs
        /// The conditional filter will be applied on default search fields as per selected invoice type. This method also applies paging/sorting when required.
        /// </summary>
        List<LedgerDTO> GetTransactions(TaskServiceArgs dataArgs);

        /// <summary>
        /// The enum argument decides whether nominal analysis lines are loaded with the
        /// transaction.
        /// </summary>
        LedgerDTO GetTransaction(long urn, GetTransactionNominalAnalysisEnum getNominalAnalysis);
        /// <summary>
        /// Check the ledger transaction is already exists or not
        /// </summary>
        bool IsTransactionExists(DbKey traderKey, string reference, System.DateTime transactionDate, InvoiceDocumentTypeEnum documentTypeAsEnum);

        /// <summary>
        /// Check the ledger transaction is already exists or not for payment an receipt types
        /// </summary>
        bool IsSecondTransactionExists(DbKey traderKey, string reference, System.DateTime transactionDate, InvoiceDocumentTypeEnum documentTypeAsEnum);

        /// <summary>
        /// Returns the live Sage entry for a database key value, not a DTO.
        /// </summary>
        TradingAccountEntry GetSageTransaction(long dbKeyVal);
    }
}
