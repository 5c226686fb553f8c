using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.SupplierPriceList.Server
{
    /// <summary>
    /// Shares its product codes with SupplierPriceListExLicence; the two differ only in type.
    /// </summary>
    public class SupplierPriceListLicence : LicenceService
    {
        public override string ProductCode => "ES200SPLSTPR";

        public override string EnterpriseProductCode => "ES200SPLENPR";
    }
}
