/*
 * Overrides LicenceService's two product-code properties with distinct fixed standard and
 * enterprise codes for this licence.
 */
using Prilelia.API.Framework.Licence;

namespace Prilelia.IxleVo.BOM
{
    public class BOMExLicence : LicenceService
    {
        public override string ProductCode
        {
            get { return "E1000BOMSTPR"; }
        }

        public override string EnterpriseProductCode
        {
            get { return "E1000BOMENPR"; }
        }
    }
}
