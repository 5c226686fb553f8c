using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.Supplier.Server
{
    /// <summary>
    /// Shares its product codes with SupplierLicence; the two differ only in type.
    /// </summary>
    public class SupplierExLicence : LicenceService
    {
        public override string ProductCode => "ES200SUPSTPR";

        public override string EnterpriseProductCode => "ES200SUPENPR";
    }
}
