using Prilelia.API.Common.Licence;

namespace Prilelia.Sage200.CustomerDeliveryAddress.Server
{
    /// <summary>
    /// Prilelia.Sage200.CustomerDeliveryAddress
    /// </summary>
    public class CustomerDeliveryAddressLicence : LicenceService
    {

        /// <summary>
        /// CDA ENTPRISE product codes, to be used in Extended Licence V4
        /// </summary>
        public override string EnterpriseProductCode => "ES200CDAENPR";

        /// <summary>
        /// CDA STANDARD product codes, to be used in Standard Licence V4
        /// </summary>
        public override string ProductCode => "ES200CDASTPR";

    }
}
