/*
 * Lists every tax code for journal detail rows, then writes the chosen code's name into the row
 * being edited.
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;

namespace Prilelia.Excelerator.Sage200.NLJournals.Browses
{
    public class NLJournalTaxCodesBrowse : TaxCodesBrowseBaseGeneric<NLJournalDetailDTO> 
    {
		/// <summary>
		/// The base receives the browse name string and the All filter, so no tax code type is
		/// excluded.
		/// </summary>
		public NLJournalTaxCodesBrowse(IBrowseServiceParams aggregate) : base(aggregate, "PurchaseTaxCodeBrowse", TaxCodeFilter.All)
		{
		}

        /// <summary>
        /// useIndex picks the spreadsheet row, and the code's Name, not its code, goes into the
        /// TaxCodeDescription column.
        /// </summary>
        protected override void PopulateTaxCode(int useIndex, TaxCodeDTO resultSet) => 
            SpreadsheetIOAPI.PutValue<NLJournalDetailDTO>(useIndex, x => x.TaxCodeDescription, resultSet.Name);
    }
}
