/*
 * A licence service for price bands that supplies fixed standard and enterprise product codes to
 * LicenceService.
 */
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.PriceBands.Server;

public class PriceBandsLicence : LicenceService
{
    public override string ProductCode => "ES200PRBSTPR";

    public override string EnterpriseProductCode => "ES200PRBENPR";
}
