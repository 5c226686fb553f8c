using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.PurchaseLedgerAllocation.Server
{
    /// <summary>
    /// Licence Access for Ledger Allocation Purchase
    /// </summary>
    public class PurchaseLedgerAllocationExLicence : LicenceService
    {
        /// <summary>
        /// ProductCode used in Sage Products licence.
        /// </summary>
        public override string ProductCode
        {
            // Must match the standard product code in the Sage licence. This is the same code as
            // PurchaseLedgerAllocationLicence.
            get { return "ES200PPASTPR"; }
        }

        /// <summary>
        /// Enterprise ProductCode used in Sage Products licence.
        /// </summary>
        public override string EnterpriseProductCode
        {
            // Enterprise product code checked against the Sage licence.
            get { return "ES200PPAENPR"; }
        }
    }
}
