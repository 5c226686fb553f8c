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
}
