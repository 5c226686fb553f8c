using System.Collections.Generic;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Types.DAO;

namespace Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation
{
    /// <summary>
    /// Allocation data for traders that have a balance due.
    /// </summary>
    public interface ILedgerAllocationSDAO : ISageBaseDAO
    {
        /// <summary>
        /// This method will provide credit/debit entries for the customer/supplier having balance due. This method also applies paging/sorting when required.
        /// </summary>
        LedgerAllocationCreditDebitDTO GetTraderCreditDebitEntries(TaskServiceArgs dataArgs);
        /// <summary>
        /// Untyped rows for the tax settlement browse.
        /// </summary>
        List<object> TaxSettlementByFieldsAsObjects(BrowseGetDataArgs dataArgs);
    }
}
