/*
 * Adapts the shared document layout printing to suppliers. PrimaryRange points at the account
 * reference column, and the default layout is the detailed aged creditors report under the
 * purchase folder. PrintItems passes the chosen items and the layout name to the supplier master
 * API and returns its success flag.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Suppliers
{
    public class SupplierItemPrint : DocumentLayoutItemPrint<SupplierDTO>
    {
        private readonly IMasterAPI<SupplierDTO> _masterAPI;

        public SupplierItemPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams, IMasterAPI<SupplierDTO> masterAPI)
            : base(layoutItemPrintParams)
        {
            // A missing master API fails at construction with ArgumentNullException instead of
            // surfacing later during a print.
            _masterAPI = masterAPI ?? throw new ArgumentNullException(nameof(masterAPI));
        }

        protected override Expression<Func<SupplierDTO, object>> PrimaryRange
        {
            get { return x => x.AccountReference; }
        }

        protected override string BrowseSelectionCaption => "Supplier Report";
        protected override string DefaultLayout => @"purchase\Purchase Ledger Aged Creditors Report (Detailed).report";

        /// <summary>
        /// The result is whatever the master API reports for the given list of items and layout.
        /// </summary>
        protected override bool PrintItems(List<string> selectedItems, string useLayoutName)
        {
            return _masterAPI.PrintItems(selectedItems, useLayoutName);
        }

        protected override string HelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/suppliers-printing";
    }
}
