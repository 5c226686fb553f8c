/*
 * Gives the delivery address add-in its own application name for the shared transaction options
 * base.
 */
using Prilelia.Excelerator.Sage200.Finance;

namespace Prilelia.Excelerator.Sage200.CustomerDeliveryAddress
{
    public class CustomerDeliveryAddressOptionsService : TransactionsExOptionsServiceBase
    {
        protected override string ApplicationName => "Sage200CustomerDeliveryAddressExcelerator";
    }
}
