/*
 * Defines the data-access contract for nominal reconciliation sessions, extending ISageBaseDAO. It
 * covers listing sessions, either all of them or those for one nominal code, and loading sessions
 * with their transactions. It also covers creating and updating sessions, and querying posted
 * transactions and allocations through BrowseGetDataArgs filters.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Types.DAO;

namespace Prilelia.Sage200.NominalReconciliation.Server
{
    public interface INominalReconciliationSDAO : ISageBaseDAO
    {
        List<NominalReconciliationBrowseDTO> GetNLReconciliationSessions();
        List<NominalReconciliationBrowseDTO> GetNLReconciliationSessions(NominalCodeDTO nominalCode);
        List<NominalReconciliationDTO> GetNLReconciliationSessionWithTrans(BrowseGetDataArgs nlReconArgs);
        short CreateNominalReconciliation(NominalReconciliationDTO NominalReconciliation);
        string UpdateNominalReconciliation(NominalReconciliationDTO NominalReconciliation);
        /// <summary>
        /// Takes an int but returns a short, the same type that CreateNominalReconciliation
        /// returns.
        /// </summary>
        short GetNextSessionID(int nominalReconciliation);
        List<NominalAccountItemsDetailDTO> GetPostedTransactionsAndOutstanding(BrowseGetDataArgs dataArgs);
        /// <summary>
        /// The excludeSessionID argument lets the amount be computed with one session's allocations
        /// left out.
        /// </summary>
        decimal FetchAllocatedAmount(long transactionID, int excludeSessionID);
        List<NLReconciliationAllocationsDTO> GetNLReconciliationAllocationsByParameters(BrowseGetDataArgs dataArgs);
    }
}
