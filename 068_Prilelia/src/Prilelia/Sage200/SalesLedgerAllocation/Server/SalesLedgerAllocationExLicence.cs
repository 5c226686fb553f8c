/*
 * Licence service for this module that reports a fixed standard product code and a fixed
 * enterprise product code, the same pair SalesLedgerAllocationLicence returns.
 */
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.SalesLedgerAllocation.Server
{
    public class SalesLedgerAllocationExLicence : LicenceService
    {
        public override string ProductCode
        {
            get { return "ES200SRASTPR"; }
        }

        public override string EnterpriseProductCode
        {
            get { return "ES200SRAENPR"; }
        }
    }
}
