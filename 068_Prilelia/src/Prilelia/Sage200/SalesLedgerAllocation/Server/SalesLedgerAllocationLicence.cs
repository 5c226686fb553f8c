/*
 * Licence service for this module; both overrides return constant product codes, so the licence
 * identity does not vary at run time.
 */
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.SalesLedgerAllocation.Server
{
    public class SalesLedgerAllocationLicence : LicenceService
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
