/*
 * Supplies nominal-ledger journal details to the generic layout-print base: rows are keyed by
 * nominal account reference, the references are read from the loaded sheet, and the chosen ones
 * are printed as a report.
 */
using System;
using System.Linq;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Prilelia.Sage200.Finance.Types.NominalLedger;
using System.Collections.Generic;
using System.Linq.Expressions;
using Prilelia.DTO.Base;

namespace Prilelia.Excelerator.Sage200.NLJournals.Printing
{
    public class NLItemPrint : DocumentLayoutItemPrint<NLJournalDetailDTO>
    {
        private readonly INLJournalAPI _nlJournalAPI;

        public NLItemPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams, INLJournalAPI nlJournalAPI) : base(layoutItemPrintParams)
        {
            // Rejecting null here lets PrintItems call the API without a check.
            _nlJournalAPI = nlJournalAPI ?? throw new ArgumentNullException("nlJournalAPI");
        }

        protected override Expression<Func<NLJournalDetailDTO, object>> PrimaryRange => x => x.NominalAccountDTO.AccountReference;

        protected override List<string> GetAllValuesOnSheet()
        {
            var item = ExceleratorServicesBase.LoadSheet();

            // If LoadSheet returns null, the lifted comparison null > 0 is false, so the method
            // falls through to return null.
            if (item?.Children.Count > 0)
            {
                // Only the first journal on the sheet is read, and null detail rows are skipped.
                return item.Children.Cast<NLJournalDTO>().First().JournalDetailDTOList
                    .Where(x => x != null)
                    .Select(x => x.NominalAccountDTO.AccountReference.ToString())
                    .ToList();
            }

            return null;
        }

        protected override bool PrintItems(List<string> selectedItems, string useLayoutName)
        {
            return _nlJournalAPI.PrintItems(selectedItems, useLayoutName);
        }

        /// <summary>
        /// The verbatim string keeps the backslash as a literal path separator.
        /// </summary>
        protected override string DefaultLayout => @"nominal\Nominal Ledger Day Book Report.report";
    
        protected override bool IsReport => true;

        protected override string BrowseSelectionCaption => "NL Accounts";
    }
}
