/*
 * Reuses the trader options service for customers, overriding only the application name under
 * which options are stored.
 */
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Services;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Customers
{
    public class CustomerOptionsService : TraderOptionsService
    {
       
        protected override string ApplicationName => "Sage200CustomersExcelerator";
    }
}
