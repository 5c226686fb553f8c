/*
 * A licence service that overrides LicenceService's two code properties to supply fixed standard
 * and enterprise product code strings.
 */
using Prilelia.API.Framework.Licence;

namespace Prilelia.Sage200Enterprise.PriceBands
{
    public class PriceBandsExLicence : LicenceService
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
