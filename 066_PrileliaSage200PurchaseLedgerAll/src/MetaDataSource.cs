using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation;
using Prilelia.API.Common.MetaData;

namespace Prilelia.Sage200.PurchaseLedgerAllocation.Server
{
    /// <summary>
    /// MetaData for Purchase Ledger Allocation
    /// </summary>
    public class MetaDataSource : IMetaDataSource
    {
        /// <summary>
        /// Application Metadata
        /// </summary>
        public API.Types.MetaData.MetaDataDefinition GetMetaData()
        {
            // Metadata is built from the base allocation DTO type, so fields added to derived DTOs
            // are not described to clients by this call.
            return DTOUtils.GetDTOInformation(typeof(PurchaseAllocationBaseDTO));
        }
    }
}
