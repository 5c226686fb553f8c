/*
 * Gives the base licence service a constant standard product code and a constant enterprise
 * product code. They are the same two values that SalesReturnsLicence returns.
 */
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.SalesOrder.Server
{
    public class SalesReturnsExLicence : LicenceService
    {
        public override string ProductCode
        {
            get
            {
                return "ES200SRTSTPR";
            }
        }

        public override string EnterpriseProductCode
        {
            get
            {
                return "ES200SRTENPR";
            }
        }     

    }
}
