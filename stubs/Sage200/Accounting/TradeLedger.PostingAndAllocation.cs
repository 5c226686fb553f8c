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
        /// their nominal accounts; then keeps the document's analysis for the drill-down of its
        /// account entry, signed as the document posts to its account (an SL invoice or a PL
        /// credit note positive, an SL credit note or a PL invoice negative): the nominal analysis
        /// lines and the control line (their balance), and apart from them the tax analysis, a
        /// line for each tax code. The project lines have views of their own.</summary>
        internal override void PostNominal(long urn)
        {
            base.PostNominal(urn);
            foreach (var i in ProjectItems.Where(i => i.NominalSpecification != null))
                NominalLedger.PostedNominalAccountEntry.Post(urn, i.NominalSpecification, -AccountSign * i.GoodsValue, InstrumentNo, i.Narrative ?? InstrumentItemNarrative, InstrumentDate, Meta.Table, 0, null);
            foreach (NominalAnalysisItem i in NominalAnalysisItems)
                PostedNominalAnalysisView.Post(urn, i.NominalSpecification, i.Narrative ?? InstrumentItemNarrative, AccountSign * i.Amount);
            PostedNominalAnalysisView.Post(urn, Common.NominalSpecification.ForSetting(ControlAccountSetting), Trader.Reference, -AccountSign * GrossValue);
            foreach (var t in TaxAnalysisItems.Where(t => t.TaxCode != null))
                new PostedTaxAnalysisView { URN = urn, Code = t.TaxCode.Code, Name = t.TaxCode.Name, TaxRate = t.TaxCode.Rate, EntryType = (int)TaxTypeEnum.Tax, TaxAmount = AccountSign * t.TaxAmount }.Update();
        }
    }

    /// <summary>A nominal analysis line of a posted invoice or credit note, or its control line.</summary>
    [Sage.ObjectStore.Builder.PersistentObject(TableName = "PostedNominalAnalysis")]
    public partial class PostedNominalAnalysisView : TaxModule.Views.NominalAccountEntryView
    {
        internal static void Post(long urn, Common.NominalSpecification spec, string narrative, decimal value)
        {
            var code = NominalLedger.NominalCodesFactory.Fetch(spec);
            new PostedNominalAnalysisView
            {
                URN = urn, AccountNumber = code.Reference, AccountCostCentre = code.CostCentreCode, AccountDepartment = code.DepartmentCode,
                AccountName = code.Name, Narrative = narrative, GoodsValueInBaseCurrency = value,
            }.Update();
        }
    }

    /// <summary>The tax analysis of a posted invoice or credit note for one tax code.</summary>
    [Sage.ObjectStore.Builder.PersistentObject(TableName = "PostedTaxAnalysis")]
    public partial class PostedTaxAnalysisView : TaxModule.Views.TaxAccountEntryView
    {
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
