/*
 * Sets up printing of customer records through the layout-based item print base class. Customers
 * are selected by account reference, and the class supplies a caption and a default report layout.
 * It passes the chosen items and layout name to the injected trader API and returns that API's
 * result unchanged.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Customers
{
	public class CustomerItemPrint : DocumentLayoutItemPrint<CustomerDTO>
	{
		private readonly ITraderAPI<CustomerDTO> _traderAPI;

		public CustomerItemPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams,
			ITraderAPI<CustomerDTO> traderAPI) : base(layoutItemPrintParams)
		{
			// The trader API is required at construction, so PrintItems can rely on it; a null
			// argument throws ArgumentNullException immediately.
			_traderAPI = traderAPI ?? throw new ArgumentNullException(nameof(traderAPI));
		}

		protected override Expression<Func<CustomerDTO, object>> PrimaryRange => x => x.AccountReference;

        protected override string BrowseSelectionCaption => "Customer Report";

        /// <summary>
        /// The escaped literal puts two backslash characters between the folder and the report file
        /// name.
        /// </summary>
        protected override string DefaultLayout => "sales\\\\Sales Ledger Aged Debtors Report (Detailed).report";

        protected override bool PrintItems(List<string> selectedItems, string useLayoutName)
		{
			return _traderAPI.PrintItems(selectedItems, useLayoutName);
		}

		protected override string HelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/customers-printing";
	}
}
