/*
 * Abstract print support for ledger DTOs that keys selected rows by account reference and passes
 * printing of the chosen items and layout name to the ledger API.
 */
namespace Prilelia.Excelerator.Sage200.Finance
{
    using System;
    using System.Collections.Generic;
    using System.Linq.Expressions;
    using Prilelia.Excelerator.Sage200.Finance.Printing;
    using Prilelia.Sage200.Finance.Server.Types;
    using Prilelia.Sage200.Finance.Types;


    public abstract class LedgerItemPrint<TDTO> : DocumentLayoutItemPrint<TDTO>
        where TDTO : LedgerDTO
    {
        protected readonly ILedgerAPI _ledgerAPI;

        public LedgerItemPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams, ILedgerAPI ledgerAPI)
            : base(layoutItemPrintParams)
        {
            // The null check here means PrintItems can call the API without checking for null.
            this._ledgerAPI = ledgerAPI ?? throw new System.ArgumentNullException("ledgerAPI");
        }

        /// <summary>
        /// The selector picks AccountReference as the column that identifies each ledger item.
        /// </summary>
        protected override Expression<Func<TDTO, dynamic>> PrimaryRange => x => x.AccountReference;

        protected override bool PrintItems(List<string> selectedItems, string useLayoutName) => _ledgerAPI.PrintItems(selectedItems, useLayoutName);

        /// <summary>
        /// Ledger items are always printed as a report.
        /// </summary>
        protected override bool IsReport => true;
    }
}
