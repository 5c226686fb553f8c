/*
 * Prints cash book transactions for chosen banks. The user picks banks in a bank browse seeded
 * from sheet values, the picked bank Ids go to the cash book API with a layout name, and the base
 * print class drives the flow using the layout, caption and range overridden here.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using Prilelia.Excelerator.Sage200.CBReceipts.Browses;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.CashBook;

namespace Prilelia.Excelerator.Sage200.CBReceipts
{
    public class CBReceiptsItemPrint<T> : DocumentLayoutItemPrint<T> where T : CBCommonDTO
    {
        private readonly ICBReceiptsAPI _cbReceiptsAPI;
        private readonly BanksBrowseNew.Factory _banksBrowseNewFactory;

        public CBReceiptsItemPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams
            , ICBReceiptsAPI cbReceiptsAPI
            , BanksBrowseNew.Factory banksBrowseNewFactory
        ) : base(layoutItemPrintParams)
        {
            // Both dependencies are required, so a null one fails at construction rather than at
            // print time.
            _cbReceiptsAPI = cbReceiptsAPI ?? throw new ArgumentNullException(nameof(cbReceiptsAPI));
            _banksBrowseNewFactory = banksBrowseNewFactory ?? throw new ArgumentNullException(nameof(banksBrowseNewFactory));
        }

        /// <summary>
        /// The receipts API is cast to ICashBookAPI to reach PrintCashBook.
        /// </summary>
        protected override bool PrintItems(List<string> selectedItems, string useLayoutName) =>
            ((ICashBookAPI)_cbReceiptsAPI).PrintCashBook(selectedItems, useLayoutName);

        protected override string DefaultLayout => "cashBook\\Cash Book Transactions Report.report";

        protected override (bool browseItems, List<string> selectedItems) BrowseSelection(List<string> sheetValues, bool isSelectedOnSheet)
        {
            // A null result from BrowseData gives (false, null); otherwise every returned row is
            // taken as a BankDTO and its Id collected. isSelectedOnSheet is not read.
            var ans = _banksBrowseNewFactory(sheetValues).BrowseData();
            return ans == null ? (false, null) : (true ,ans.DataRows.Cast<BankDTO>().Select(x => x.Id).ToList());
        }

        /// <summary>
        /// The bank reference column of the sheet is the range the base class reads selections
        /// from.
        /// </summary>
        protected override Expression<Func<T, object>> PrimaryRange => x => x.BankReference;

        protected override string BrowseSelectionCaption => "Cash Receipts";

        protected override bool IsReport => true;
    }
}
