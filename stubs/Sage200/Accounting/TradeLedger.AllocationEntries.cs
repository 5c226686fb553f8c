// Stand-in for the Sage 200 SDK (not the real SDK): how the allocation views of Sage.Accounting.TradeLedger
// class an account entry. A posted entry keeps the type of its document (Invoice, CreditNote,
// EntryTypeCashReceived for a receipt or payment), which the transaction enquiry and the duplicate
// checks read. Its net, tax, gross and allocated values are the document's own (as the transaction
// enquiry downloads them); its other values are signed by the side the document takes in an
// allocation, in either ledger: an invoice is a debit (positive), a credit note, receipt or payment
// a credit (negative). (The nominal postings and the
// account balance keep the account's own sign.) An allocation view reads the entry as that side:
// an invoice stays a debit (Invoice, SEntryType.SalesInvoice), a credit note is a Notification and
// a receipt or payment an AccountEntryTran, the credit types the allocation filters pick.
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Accounting.TradeLedger
{
    public abstract partial class TradingInstrument
    {
        /// <summary>The sign of the entry's values: an invoice is a debit, any other document a credit.</summary>
        internal int EntrySign => EntryType == TradingAccountEntryTypeEnum.Invoice ? 1 : -1;
    }

    public partial class TradingAllocationEntryView
    {
        /// <summary>The type of the entry in an allocation (read from its posted type, never stored).</summary>
        [MetaDataField(IsTransient = true)]
        public override TradingAccountEntryTypeEnum EntryType
        {
            get => PostedEntryType == TradingAccountEntryTypeEnum.CreditNote ? TradingAccountEntryTypeEnum.Notification
                : PostedEntryType == TradingAccountEntryTypeEnum.EntryTypeCashReceived ? TradingAccountEntryTypeEnum.AccountEntryTran
                : PostedEntryType;
            set { }
        }

        /// <summary>The type the entry was posted with.</summary>
        public virtual TradingAccountEntryTypeEnum PostedEntryType =>
            ObjectStoreEngine.Table(GetType()).Rows.TryGetValue(PrimaryKey.GetDbKey().Value, out var row) && row.TryGetValue("EntryType", out var type)
                ? Values.To<TradingAccountEntryTypeEnum>(type) : TradingAccountEntryTypeEnum.None;

        public override string EntryTypeString => PostedEntryType.ToString();
    }
}
