/*
 * A licence service that overrides ProductCode and EnterpriseProductCode with fixed strings
 * identical to those in PriceBandsExLicence.
 */
using Prilelia.API.Framework.Licence;

namespace Prilelia.Sage200Enterprise.PriceBands
{    
    public class PriceBandsLicence : LicenceService
    {
        public override string ProductCode
        {
            get { return "ES200PRBSTPR"; }
        }

        public override string EnterpriseProductCode
        {
            get { return "ES200PRBENPR"; }
        }
    }
}
