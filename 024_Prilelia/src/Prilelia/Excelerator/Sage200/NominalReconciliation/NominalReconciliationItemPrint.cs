/*
 * Prints nominal reconciliation detail lines as a report. The selected items are taken from the
 * Reference column of each transaction line and sent to the nominal reconciliation API's
 * PrintItems. That call uses the named layout, or the Nominal Ledger Day Book report by default.
 */
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;
using Prilelia.Sage200.Finance.Types;
using System;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Sage200.NominalReconciliation
{
    public class NominalReconciliationItemPrint : DocumentLayoutItemPrint<NominalReconciliationDetailDTO>
    {
        private readonly INominalReconciliationAPI _nominalReconciliationAPI;

        public NominalReconciliationItemPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams, INominalReconciliationAPI nominalReconciliationAPI): base(layoutItemPrintParams)
        {
            // A null API is rejected here, so PrintItems can call it without checking.
            _nominalReconciliationAPI = nominalReconciliationAPI ?? throw new ArgumentNullException("nominalReconciliationAPI");
        }

        protected override bool PrintItems(List<string> selectedItems, string useLayoutName)
        {
            return _nominalReconciliationAPI.PrintItems(selectedItems, useLayoutName);
        }

        /// <summary>
        /// A path relative to the layout store, with the backslash escaped in the C# string.
        /// </summary>
        protected override string DefaultLayout => "nominal\\Nominal Ledger Day Book Report.report";

        protected override bool IsReport => true;

        /// <summary>
        /// The nominal account of each transaction line (its Reference) is the item printed.
        /// </summary>
        protected override Expression<Func<NominalReconciliationDetailDTO, object>> PrimaryRange => x => x.Reference;

        /// <summary>
        /// The caption shown on the browse used to pick which accounts to print.
        /// </summary>
        protected override string BrowseSelectionCaption => "NL Accounts";
    }
}
