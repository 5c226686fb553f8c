/*
 * Supplies the base licence service with two fixed codes, a standard product code and an
 * enterprise product code. The standard code matches the one in SalesOrderLicence.
 */
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.SalesOrder.Server
{
    public class SalesOrderExLicence : LicenceService
    {
        public override string ProductCode
        {
            get
            {
                return "ES200SORSTPR";
            }
        }

        public override string EnterpriseProductCode
        {
            get
            {
                return "ES200SORENPR";
            }
        }
    }

}
