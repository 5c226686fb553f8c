/*
 * Licence service for the extended payments product, supplying a standard and an enterprise
 * product code to the base licence service.
 */
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.CBReceipts.Server
{
    public class CBPaymentsExLicence : LicenceService
    {
        public override string ProductCode => "ES200CBPSTPR";

        public override string EnterpriseProductCode => "E200CBPENPR";
    }
}
