/*
 * Licence service for the extended receipts product, supplying a standard and an enterprise
 * product code to the base licence service.
 */
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.CBReceipts.Server
{
    public class CBReceiptsExLicence : LicenceService
    {
        public override string ProductCode => "ES200CBRSTPR";

        public override string EnterpriseProductCode => "E1000CBRENPR";
    }
}
