/*
 * Prints customer delivery address reports. It plugs into a generic layout printing base that is
 * typed on the header DTO. Account reference is the primary range, and the item list caption is
 * fixed. The work is handed to the delivery address API, which must be supplied to the
 * constructor.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress;

namespace Prilelia.Excelerator.Sage200.CustomerDeliveryAddress
{
    public class CustomerDeliveryAddressItemPrint : DocumentLayoutItemPrint<CustomerDeliveryAddressDTO>
    {
        private readonly ICustomerDeliveryAddressAPI _customerDeliveryAddressAPI;
        public CustomerDeliveryAddressItemPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams, ICustomerDeliveryAddressAPI customerDeliveryAddressAPI) : base(layoutItemPrintParams)
        {
            _customerDeliveryAddressAPI = customerDeliveryAddressAPI ?? throw new ArgumentNullException(nameof(customerDeliveryAddressAPI));
        }

        /// <summary>
        /// The base uses this column to decide which sheet values identify the items to print.
        /// </summary>
        protected override Expression<Func<CustomerDeliveryAddressDTO, object>> PrimaryRange => x => x.AccountReference;

        /// <summary>
        /// The backslash is escaped, so the layout path is a relative folder and file name, "sales"
        /// then the report file.
        /// </summary>
        protected override string DefaultLayout => "sales\\Sales Ledger Aged Debtors Report (Detailed).report";

        protected override bool IsReport => true;

        protected override string BrowseSelectionCaption => "Customer Delivery Addresses";

        /// <summary>
        /// The selected account references and layout name go to the API unchanged, and its success
        /// flag is returned as it is.
        /// </summary>
        protected override bool PrintItems(List<string> selectedItems, string useLayoutName)
        {
            return _customerDeliveryAddressAPI.PrintItems(selectedItems, useLayoutName);
        }
    }
}
