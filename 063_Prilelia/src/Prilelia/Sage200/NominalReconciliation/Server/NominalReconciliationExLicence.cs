/*
 * Supplies the standard and enterprise product codes that the licence service checks for nominal
 * reconciliation.
 */
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.NominalReconciliation.Server
{
    public class NominalReconciliationExLicence : LicenceService
    {
        public override string EnterpriseProductCode => "ES200NLRTCPR";
        public override string ProductCode => "ES200NLRSTPR";
    }
}
