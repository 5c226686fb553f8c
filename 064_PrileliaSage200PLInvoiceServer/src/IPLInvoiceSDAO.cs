/*
 * Declares the purchase-ledger data-access contract: everything from ILedgerInvoiceSDAO, plus a
 * lookup that turns an account reference into a Supplier.
 */
#region Using Directives

using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;
using System.Runtime;

#endregion

namespace Prilelia.Sage200.PLInvoice.Server {
    public interface IPLInvoiceSDAO : ILedgerInvoiceSDAO{
        Supplier GetSupplier(string reference);
    }
}
