/*
 * Overrides the two licence code properties with constants. They are the same pair that
 * SalesQuotationExLicence returns, so both classes report identical codes.
 */
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.SalesOrder.Server
{
    public class SalesQuotationLicence : LicenceService
    {
        public override string ProductCode
        {
            get
            {
                return "ES200SQTSTPR";
            }
        }

        public override string EnterpriseProductCode
        {
            get
            {
                return "ES200SQTTCPR";
            }
        }


    }
}
