/*
 * Licence service that reports the same product code for both standard and enterprise invoicing
 * checks.
 */
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.Invoicing.Server
{
    public class InvoicingExLicence : LicenceService
    {
        public override string ProductCode => "ES200INVSTPR";
        public override string EnterpriseProductCode => "ES200INVSTPR";
    }
}
