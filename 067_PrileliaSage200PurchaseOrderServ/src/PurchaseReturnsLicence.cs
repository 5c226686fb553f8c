/*
 * Overrides LicenceService's standard and enterprise product codes for purchase returns, matching
 * PurchaseReturnsExLicence exactly.
 */
namespace Prilelia.Sage200.PurchaseOrder.Server
{
    using Prilelia.API.Common.Licence;

    public class PurchaseReturnsLicence : LicenceService
    {
        public override string ProductCode
        {
            get { return "ES200PRTSTPR"; }
        }

        public override string EnterpriseProductCode
        {
            get { return "ES200PRTENPR"; }
        }
    }
}
