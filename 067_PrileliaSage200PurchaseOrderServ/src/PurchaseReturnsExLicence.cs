/*
 * Overrides both LicenceService product codes for purchase returns, with values identical to
 * PurchaseReturnsLicence.
 */
namespace Prilelia.Sage200.PurchaseOrder.Server
{
    using Prilelia.API.Common.Licence;

    public class PurchaseReturnsExLicence : LicenceService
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
