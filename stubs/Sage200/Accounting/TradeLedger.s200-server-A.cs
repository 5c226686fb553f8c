// Stand-in for the Sage 200 SDK (not the real SDK): additions to Sage.Accounting.TradeLedger for
// the SL and PL invoices, cash book and allocation server parts.
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.ProjectCosting.Integration;
namespace Sage.Accounting.TradeLedger
{
    public abstract partial class TradingNotificationInstrument
    {
        /// <summary>The account; an invoice or credit note given its account holds, as its first
        /// tax analysis line, one for the account's default tax code.</summary>
        public override Trader Trader
        {
            get => base.Trader;
            set
            {
                base.Trader = value;
                if (value?.DefaultTaxCode != null && TaxAnalysisItems.Count == 0) TaxAnalysisItems.AddNew().TaxCode = value.DefaultTaxCode;
            }
        }

        /// <summary>The lines of the document's project analysis, which are part of its nominal
        /// analysis.</summary>
        private IEnumerable<PCProjectAnalysisItem> ProjectItems =>
            ((IProjectAnalysed)this).ProjectCoordinators.SelectMany(c => c.ProjectAnalysisItems);

        public override decimal NominalAnalysisTotal => base.NominalAnalysisTotal + ProjectItems.Sum(i => i.GoodsValue);

        /// <summary>Posts the nominal analysis, tax and control account, and the project lines to
        /// their nominal accounts.</summary>
        internal override void PostNominal(long urn)
        {
            base.PostNominal(urn);
            foreach (var i in ProjectItems.Where(i => i.NominalSpecification != null))
                NominalLedger.PostedNominalAccountEntry.Post(urn, i.NominalSpecification, -AccountSign * i.GoodsValue, InstrumentNo, i.Narrative ?? InstrumentItemNarrative, InstrumentDate, Meta.Table, 0, null);
        }
    }

    /// <summary>A nominal analysis line is released with its document.</summary>
    public partial class NominalAnalysisItem : System.IDisposable
    {
        public void Dispose()
        {
        }
    }

    public partial class TradingAllocationAdjustment
    {
        /// <summary>Gives the adjustment the fields its ledger's entry lists are set through, for
        /// example "SalesCreditEntries" and "SalesDebitEntries".</summary>
        internal void AddEntryFields(string ledger)
        {
            Fields.Add(new EntriesField(ledger + "CreditEntries", () => CreditEntries, v => _credits = v));
            Fields.Add(new EntriesField(ledger + "DebitEntries", () => DebitEntries, v => _debits = v));
        }

        /// <summary>A field that reads and sets one of the adjustment's entry lists.</summary>
        private sealed class EntriesField : Sage.ObjectStore.Field
        {
            private readonly System.Func<TradingAllocationEntryViews> _get;
            private readonly System.Action<TradingAllocationEntryViews> _set;

            public EntriesField(string name, System.Func<TradingAllocationEntryViews> get, System.Action<TradingAllocationEntryViews> set)
            {
                Name = name;
                _get = get;
                _set = set;
            }

            public override object Value
            {
                get => _get();
                set => _set((TradingAllocationEntryViews)value);
            }
        }
    }
}

namespace Sage.Accounting.SalesLedger
{
    public partial class SalesAllocationAdjustment
    {
        public SalesAllocationAdjustment()
        {
            AddEntryFields("Sales");
        }
    }
}

namespace Sage.Accounting.PurchaseLedger
{
    public partial class PurchaseAllocationAdjustment
    {
        public PurchaseAllocationAdjustment()
        {
            AddEntryFields("Purchase");
        }
    }
}
