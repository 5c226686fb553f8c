// Stand-in for the Sage 200 SDK (not the real SDK): additions to Sage.Accounting.NominalLedger for
// the NL journals, nominal reconciliation and cash book server parts.
using System.Linq;
using Sage.Accounting.TaxModule;
using Sage.ObjectStore;

namespace Sage.Accounting.NominalLedger
{
    public partial class PendingNominalBatchEntry
    {
        /// <summary>A journal taken from the batch table (posted, or deleted) takes its lines and
        /// recurring dates with it.</summary>
        protected internal override void OnDeleting()
        {
            foreach (var item in Stored(new PendingNominalBatchEntryItems())) item.Delete();
            foreach (var date in Stored(new RecurringNominalJournalEntryDates())) date.Delete();
        }

        /// <summary>The stored rows of the collection that belong to this journal, also those
        /// taken out of its lists since it was read.</summary>
        private System.Collections.Generic.List<T> Stored<T>(PersistentObjectCollection<T> rows) where T : PersistentObject, new()
        {
            rows.Query.Filters.Add(new Filter("NLNominalBatchEntryID", PrimaryKey.GetDbKey()));
            return rows.ToList();
        }
    }

    public partial class PendingNominalBatchEntryItem
    {
        /// <summary>A new journal line carries the company's first tax code (the zero rate of the
        /// demo company) until the caller sets one.</summary>
        public PendingNominalBatchEntryItem()
        {
            TaxCodeDbKey = Key(new TaxCodes().OrderBy(c => c.Code).FirstOrDefault());
        }
    }

    public partial class NominalSettlementJournalInstrumentItem
    {
        /// <summary>The line's tax code and the tax its gross amount holds.</summary>
        public virtual TaxCode TaxCode { get; set; }
        public virtual decimal TaxAmount { get; set; }
    }
}
