/*
 * Gives the base trader provider the customer key names it uses to generate the next account
 * reference, and reports whether a candidate reference is already taken.
 */
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Core;
using Prilelia.Sage200.Finance.Server.Trader;

namespace Prilelia.Sage200.Customers.Server
{
    public class CustomerNextValueProvider : TraderNextValueProvider
    {
        public CustomerNextValueProvider(ISystemKeyDAO systemKeyDao) : base(systemKeyDao)
        {
        }


        protected override string LastNumberKey
        {
            get
            {
                return "CustomerLastUpdatedNumber";
            }
        }

        protected override string ReferenceFormatKey
        {
            get
            {
                return "CustomerAccountReferenceFormat";
            }
        }

        protected override bool IsNumberInUse(string newReference)
        {
            // A reference counts as taken when the customer factory returns a customer for it; a
            // null fetch means it is free.
            return !(Sage.Accounting.SalesLedger.CustomerFactory.Factory.Fetch(newReference) is null);
        }
    }
}
