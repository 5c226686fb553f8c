using Prilelia.Sage200.Finance.Server.Core;
using Prilelia.Sage200.Finance.Server.Trader;

namespace Prilelia.Sage200.Supplier.Server
{
    /// <summary>
    /// Numbers new supplier accounts from system keys shared by the trader base class.
    /// </summary>
    public class SupplierNextValueProvider : TraderNextValueProvider
    {
        public SupplierNextValueProvider(ISystemKeyDAO systemKeyDao) : base(systemKeyDao)
        {
        }

        protected override string LastNumberKey => "SupplierLastUpdatedNumber";

        protected override string ReferenceFormatKey => "SupplierAccountReferenceFormat";

        protected override bool IsNumberInUse(string newReference)
        {
            return !(Sage.Accounting.PurchaseLedger.SupplierFactory.Factory.Fetch(newReference) is null);
        }
    }
}
