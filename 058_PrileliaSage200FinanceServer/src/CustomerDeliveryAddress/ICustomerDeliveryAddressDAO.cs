/*
 * Data access for customer delivery addresses: one lookup by account reference that returns a DTO,
 * and a browse query that returns untyped row objects shaped by BrowseGetDataArgs.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress;
using Prilelia.Sage200.Types.DAO;

namespace Prilelia.Sage200.Finance.Server.CustomerDeliveryAddress
{
    public interface ICustomerDeliveryAddressDAO : ISageBaseDAO
    {
        CustomerDeliveryAddressDTO GetCustomerDeliveryAddressDetails(string accountReference);
        List<object> CustomerDeliveryAddressByFieldsAsObjects(BrowseGetDataArgs dataArgs);
    }
}
