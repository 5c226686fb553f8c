/*
 * Gives the LicenceService base fixed enterprise and standard product codes through two property
 * overrides, returning the same strings as StockLicence.
 */
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.Stock.Server
{
    public class StockExLicence : LicenceService
    {
        public override string EnterpriseProductCode
        {
            get { return "ES200STMENPR"; }
        }

        public override string ProductCode
        {
            get { return "ES200STMSTPR"; }
        }
    }
}
