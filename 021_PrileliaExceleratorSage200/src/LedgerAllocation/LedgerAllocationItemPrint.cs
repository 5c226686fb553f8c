/*
 * Supplies the allocation-specific settings for a document layout print and hands the printing
 * itself to an injected allocation API. The account serves as the primary range, "Allocations" is
 * the selection caption, and the item is flagged as a report. Concrete subclasses fix TAlloc to a
 * particular ledger's allocation type.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.LedgerAllocation
{
    //This is an abstract parent class for a printing of an allocation report for a given set of  accounts
    public abstract class LedgerAllocationItemPrint<TAlloc> : DocumentLayoutItemPrint<TAlloc>
        where TAlloc : TraderAllocationDTO
    {
        #region Fields and constructors

        private readonly ILedgerAllocationAPI _ledgerAllocationAPI;

        public LedgerAllocationItemPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams, ILedgerAllocationAPI ledgerAllocationAPI)
            : base(layoutItemPrintParams)
        {
            // The API is rejected here when null, so PrintItems can call it without a check.
            if (ledgerAllocationAPI == null)
                throw new ArgumentNullException("ledgerAllocationAPI");

            _ledgerAllocationAPI = ledgerAllocationAPI;
        }

        #endregion

        #region Overriden properties and methods

        protected override Expression<Func<TAlloc, object>> PrimaryRange
        {
            // The range is taken from each allocation's Account property.
            get { return x => x.Account; }
        }

        protected override string BrowseSelectionCaption
        {
            get { return "Allocations"; }
        }

        protected override bool PrintItems(List<string> selectedItems, string useLayoutName)
        {
            // The selected items and layout name go to the API unchanged, and its success flag is
            // returned as is.
            return _ledgerAllocationAPI.Print(selectedItems, useLayoutName);
        }

        protected override bool IsReport
        {
            get { return true; }
        }

        #endregion
    }
}
