/*
 * Licence service for invoicing; its standard and enterprise product codes match each other and
 * those of InvoicingExLicence.
 */
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.Invoicing.Server
{
    public class InvoicingLicence : LicenceService
    {
        public override string ProductCode => "ES200INVSTPR";
        public override string EnterpriseProductCode => "ES200INVSTPR";
    }
}
