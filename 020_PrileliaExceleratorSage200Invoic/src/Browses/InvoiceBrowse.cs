/*
 * Builds the invoice lookup on top of the shared order browse. The caller's function fills the
 * list, the SOP services give the metadata, and the invoicing API fetches the picked documents in
 * full.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Invoicing.Browses
{
    /// <summary>
    /// Lists the invoices and credit notes for the document number lookup and the download; the
    /// picked documents are fetched in full by number (a blank type is read as an invoice).
    /// </summary>
    public class InvoiceBrowse : Order<InvoiceDTO, InvoiceItemDTO>
    {
        /// <summary>
        /// The full-fetch lambda turns the API's invoices into a plain object list, the shape the
        /// base expects.
        /// </summary>
        public InvoiceBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, IInvoicingAPI invoicingAPI, ISOPBrowseServiceParams browseServiceParams)
            : base(getDataFunc, browseServiceParams.SOPBrowseServices.GetSOPInvoiceMetadata,
                args => invoicingAPI.GetInvoices(args).Cast<object>().ToList(), browseServiceParams)
        {
        }

        /// <summary>
        /// The download and the lookup keep separate settings, e.g. "SalesInvoicesInvoiceDownload"
        /// plus the postfix when downloading.
        /// </summary>
        protected override string SettingsFileName => IsDownload ? "SalesInvoicesInvoiceDownload" + FileNamePostFix : "SalesInvoicesInvoiceBrowse" + FileNamePostFix;

        protected override string CaptionText => "Invoices / Credit Notes";

        protected override OrderDataServiceArgs CreateDataArgs(IEnumerable<string> getTheseFields, OrderStatusFetchEnum orderStatusStatus, string accountName, bool isHeaderOnly)
        {
            // A null account is sent as an empty string.
            return new OrderDataServiceArgs(getTheseFields) { OrderStatus = orderStatusStatus, AccountName = accountName ?? string.Empty, HeaderOnly = isHeaderOnly };
        }

        protected override OrderDataServiceArgs CreateSelectedDataArgs(List<object> getTheseCodes, bool isHeaderOnly)
        {
            // Each picked code becomes a fetch with that code as its number and an empty type. A
            // null code gives a null number.
            return new OrderDataServiceArgs(getTheseCodes.Select(x => (object)new InvoiceFetchDTO(x?.ToString(), "")).ToList(), isHeaderOnly);
        }
    }
}
