/*
 * Supplies LicenceService with one fixed code used as both the standard and the enterprise product
 * code.
 */
using Prilelia.API.Framework.Licence;

namespace Prilelia.IxleVo.BOM
{
    public class BOMLicence : LicenceService
    {
        public override string ProductCode
        {
            get { return "BOMAPI"; }
        }

        public override string EnterpriseProductCode
        {
            get { return "BOMAPI"; }
        }
    }
}
