/*
 * Supplies the standard and enterprise product codes for licensing the customers module.
 */
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.Customers.Server
{
    public class CustomersExLicence : LicenceService
    {
        public override string ProductCode => "ES200CUSSTPR";

        public override string EnterpriseProductCode => "ES200CUSENPR";
    }
}
