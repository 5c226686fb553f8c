/*
 * Licence service that gives the base class this edition's standard and enterprise product codes.
 */
using Prilelia.API.Common.Licence;
using Prilelia.API.Types;

namespace Prilelia.Sage200.NLJournals.Server
{
    public class NLJournalsExLicence : LicenceService
    {
        public override string ProductCode => "ES200NLJSTPR";
        public override string EnterpriseProductCode => "ES200NLJENPR";
    }
}
