using Prilelia.API.Common;
using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.PurchaseOrder.Server
{
    /// <summary>
    /// Licence service for purchase order
    /// </summary>
    /// <remarks>
    /// The Prilelia Registration Key needs to be changed every time the product is updated.
    /// This is achieved by running the Voucher Tool and inserting the module names into the database
    /// </remarks>
    public class PurchaseOrderExLicence : LicenceService
    {
        /// <summary>
        /// Licence Service in 200 Only with this Registration key
        /// </summary>
        public override string ProductCode
        {
            get
            {
                // Must match the registered standard-edition product code. It is the same value
                // that PurchaseOrderLicence returns.
                return "ES200PORSTPR";
            }
        }

        /// <summary>
        /// Licence Service in 200 Enterprise with this Registration key
        /// </summary>
        public override string EnterpriseProductCode
        {
            get
            {
                // Enterprise code for this licence. This is the only value that differs from
                // PurchaseOrderLicence.
                return "ES200PORENPR";
            }
        }
    }
}
