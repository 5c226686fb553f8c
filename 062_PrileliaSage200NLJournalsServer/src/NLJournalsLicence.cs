/*
 * Licence service that gives the base class this API product's standard and enterprise product
 * codes.
 */
using Prilelia.API.Common.Licence;
using Prilelia.API.Types;

namespace Prilelia.Sage200.NLJournals.Server
{
    public class NLJournalsLicence : LicenceService
    {
        public override string ProductCode => "ES200NLJSAPI";
        public override string EnterpriseProductCode => "WS200NLJMDPR";
    }
}
