/*
 * Supplies product codes for the licence service that the API server pairs with
 * NominalReconciliationExLicence, whose codes match these.
 */
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.NominalReconciliation.Server
{
    public class NominalReconciliationLicence : LicenceService
    {
        public override string EnterpriseProductCode => "ES200NLRTCPR";
        public override string ProductCode => "ES200NLRSTPR";
    }
}
