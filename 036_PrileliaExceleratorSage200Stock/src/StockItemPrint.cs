/*
 * Supplies the stock-specific settings that the generic document-layout printer needs to print
 * StockDto records. The base class takes the shared print parameters, and this class adds the
 * stock API call that does the printing, a default report layout, the Code field as the range to
 * select on, a browse caption and a help page.
 */
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Stock
{
    public class StockItemPrint
        : DocumentLayoutItemPrint<StockDto>   
    {
        private IStockAPI _stockAPI;
        public StockItemPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams, IStockAPI stockAPI)
            : base(layoutItemPrintParams)
        {
            // The stock API is required, so a missing one fails here at construction rather than
            // later when printing.
            _stockAPI = stockAPI ?? throw new ArgumentNullException("stockAPI");
        }


        /// <summary>
        /// Passes the chosen item keys and layout name straight to the stock API and returns
        /// whatever success flag it reports.
        /// </summary>
        protected override bool PrintItems(List<string> selectedItems, string useLayoutName)
        {
            return _stockAPI.PrintItems(selectedItems, useLayoutName);
        }
        protected override string DefaultLayout
        {
            get
            {
                return @"stock\Stock Item Details.report";
            }
        }

        protected override System.Linq.Expressions.Expression<Func<StockDto, object>> PrimaryRange
        {
            get
            {
                // Records are picked by their stock Code.
                return x => x.Code;
            }
        }

        protected override string BrowseSelectionCaption
        {
            get
            {
                return "Stock";
            }
        }

        protected override string HelpPage
        {
            get
            {
                return @"https://help.example/articles/#!sage-200-excelerator-online-help-publication/stock-printing";
            }
        }

    }
}
