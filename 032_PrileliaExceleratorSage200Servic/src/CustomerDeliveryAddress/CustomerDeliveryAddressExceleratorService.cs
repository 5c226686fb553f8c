using System;
using Prilelia.Excelerator.Core;
using Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress;

namespace Prilelia.Excelerator.Sage200.Services.CustomerDeliveryAddress
{
    /// <summary>
    /// Customer Delivery Address excelerator service class
    /// </summary>
    public class CustomerDeliveryAddressExceleratorService : ExceleratorServicesBase
    {
        /// <summary>
        /// CustomerDeliveryAddressExceleratorService's constructor.
        /// </summary>
        /// <param name="servicesBaseParams"> Services base params implementation.</param>
        public CustomerDeliveryAddressExceleratorService(IExceleratorServicesBaseParams servicesBaseParams)
            : base(servicesBaseParams)
        {
        }

        /// <summary>
        /// Load Sheet to Back office.
        /// </summary>
        /// <returns>Main Business DTO.</returns>
        protected override DTO.Base.MainBusinessDTO InternalLoadSheet()
        {
            try
            {
                // Progress is hidden in the finally block, so it runs even if loading or the flag
                // loop throws.
                var deliveryAddresses = SpreadsheetIOAPI.LoadSheet<CustomerDeliveryAddressBaseDTO>();

                //set the setting to not to overwrite all
                if (deliveryAddresses.CustomerDeliveryAddressList == null || deliveryAddresses.CustomerDeliveryAddressList.Count <= 0)
                    return deliveryAddresses;

                // Every loaded address has overwrite turned off and warnings kept, whatever the
                // sheet held. A null or empty list is returned unchanged.
                foreach (var item in deliveryAddresses.CustomerDeliveryAddressList)
                {
                    item.IgnoreAllWarnings = false;
                    item.CanOverWrite = false;
                }

                return deliveryAddresses;
            }
            finally
            {
                HideProgress();
            }
        }
    }
}
