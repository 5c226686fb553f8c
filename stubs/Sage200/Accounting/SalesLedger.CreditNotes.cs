// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.SalesLedger members that the
// tax settlement server calls.
namespace Sage.Accounting.SalesLedger
{
    public partial class SalesCreditNoteInstrument
    {
        /// <summary>A credit note given only its tax value (no goods) puts it on its one tax
        /// analysis line when that line holds nothing yet.</summary>
        public override void Validate()
        {
            if (NetValue == 0 && TaxAnalysisItems.Count == 1 && TaxAnalysisItems[0].TaxAmount == 0) TaxAnalysisItems[0].TaxAmount = TaxValue;
            base.Validate();
        }
    }
}
