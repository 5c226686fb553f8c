// Stand-in for the Sage 200 SDK (not the real SDK): additions to Sage.Accounting.PurchaseLedger for
// the purchase ledger allocation server part.
using Sage.ObjectStore;

namespace Sage.Accounting.PurchaseLedger
{
    public partial class PurchaseBankPaymentInstrumentFactory : ObjectFactory<PurchaseBankPaymentInstrumentFactory, PurchaseBankPaymentInstrument>
    {
    }
}
