/*
 * Runs the invoicing server API, built from InvoicingStandardObjectBindings through OrderModule's
 * static Build, Api, Batch, Document, Item and Errors helpers, against the shared company. The
 * tests post invoices and credit notes, check the customer's ledger balance, download by number,
 * browse by status and by account, print, and refuse a bad type or a missing licence. Tests in one
 * xUnit collection do not run in parallel, so each test sees only its own changes to the company's
 * data while it runs.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Invoicing;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Invoicing.Server;
using Prilelia.Tests.OrderServers;
using Sage.Accounting.Reporting;
using Sage.Accounting.SalesLedger;
using Xunit;
using static Prilelia.Tests.OrderServers.OrderModule;

namespace Prilelia.Tests.InvoicingServer
{
    // The invoicing module's server API as 035's factory joins it (InvoicingStandardObjectBindings).
    [Collection(Company)]
    public class InvoicingTests
    {
        /// <summary>
        /// Sets the document type, then hands the DTO to OrderModule's Document helper along with
        /// the account and lines.
        /// </summary>
        private static InvoiceDTO Invoice(string type, string account, params InvoiceItemDTO[] lines) =>
            Document(new InvoiceDTO { DocumentType = type }, account, lines);

        /// <summary>
        /// Saves a one-invoice batch and fails the test with the Errors text if any error came
        /// back. Otherwise it returns the number Save assigned, read from the single invoice in the
        /// returned batch.
        /// </summary>
        private static string Post(IInvoicingAPI api, InvoiceDTO invoice)
        {
            var saved = (InvoiceBaseDTO)api.Save(Batch(new InvoiceBaseDTO(), invoice));
            Assert.True(saved.ErrorList.Count == 0, Errors(saved));
            return saved.InvoicesList.Single().DocumentNo;
        }

        /// <summary>
        /// Fetches by number and type. Single makes the test fail unless exactly one document comes
        /// back.
        /// </summary>
        private static InvoiceDTO Download(IInvoicingAPI api, string number, string type) =>
            (InvoiceDTO)api.GetInvoices(new OrderDataServiceArgs(new List<object> { new InvoiceFetchDTO(number, type) }, false)).Single();

        [Fact]
        public void InvoiceAndCreditNotePostToTheSalesLedgerAndAreDownloaded()
        {
            using (var container = Build(new InvoicingStandardObjectBindings()))
            {
                var api = Api<IInvoicingAPI>(container);
                // Enumerates the customers afresh on each call, so before and after reflect the
                // posts made in between.
                decimal Balance() => new Customers().Cast<Customer>().Single(c => c.Reference == "ABB001").Balance;
                var before = Balance();

                var invoice = Post(api, Invoice("Invoice", "ABB001", Item<InvoiceItemDTO>("WIDGET", 2, 10m)));
                var credit = Post(api, Invoice("CreditNote", "ABB001", Item<InvoiceItemDTO>("WIDGET", 1, 10m)));

                var read = Download(api, invoice, "Invoice");
                // The line net is 2 × 10 = 20, and it comes back as a number joined into the
                // string.
                Assert.Equal(new[] { "ABB001", "Invoice", "WIDGET:20" }, new[] { read.Account, read.DocumentType, read.InvoiceItemList.Single().Code + ":" + read.InvoiceItemList.Single().LineNet });
                Assert.Equal("CreditNote", Download(api, credit, "CreditNote").DocumentType);
                // The balance moves by gross amounts. The invoice's 20 net becomes 24 and the
                // credit's 10 net becomes 12, so the balance rises by 12 in all; on these figures
                // WIDGET carries tax of a fifth of net.
                Assert.Equal(before + 24m - 12m, Balance());
            }
        }

        // Browse args of the plain type are read as no order args: the document comes with its lines.
        [Fact]
        public void InvoicesFetchedWithPlainBrowseArgsComeWithTheirLines()
        {
            using (var container = Build(new InvoicingStandardObjectBindings()))
            {
                var api = Api<IInvoicingAPI>(container);
                var number = Post(api, Invoice("Invoice", "ABB001", Item<InvoiceItemDTO>("WIDGET", 1, 10m)));

                // The args are BrowseGetDataArgs, not OrderDataServiceArgs, yet the document still
                // comes back with its lines.
                var read = (InvoiceDTO)api.GetInvoices(new BrowseGetDataArgs(new List<object> { new InvoiceFetchDTO(number, "Invoice") }, null)).Single();

                Assert.Equal("WIDGET", read.InvoiceItemList.Single().Code);
            }
        }

        // An invoice and a credit note of one batch move the balance by their difference.
        [Fact]
        public void InvoiceAndCreditNoteOfOneBatchMoveTheBalanceByTheirDifference()
        {
            using (var container = Build(new InvoicingStandardObjectBindings()))
            {
                decimal Balance() => new Customers().Cast<Customer>().Single(c => c.Reference == "BRO001").Balance;
                var before = Balance();

                var saved = Api<IInvoicingAPI>(container).Save(Batch(new InvoiceBaseDTO(),
                    Invoice("Invoice", "BRO001", Item<InvoiceItemDTO>("WIDGET", 3, 25m)), Invoice("CreditNote", "BRO001", Item<InvoiceItemDTO>("WIDGET", 2, 11m))));

                Assert.True(saved.ErrorList.Count == 0, Errors(saved));
                // Both documents carry the same one-fifth tax. The invoice is 3 × 25 = 75 net, 90
                // gross; the credit is 2 × 11 = 22 net, 26.4 gross; the balance therefore rises by
                // 63.6.
                Assert.Equal(before + 90m - 26.4m, Balance());
            }
        }

        // The invoice browse with a status option: a posted (complete) invoice is listed among
        // the completed documents and not among the open ones.
        [Fact]
        public void PostedInvoiceIsBrowsedAsCompletedNotAsOpen()
        {
            using (var container = Build(new InvoicingStandardObjectBindings()))
            {
                var api = Api<IInvoicingAPI>(container);
                var number = Post(api, Invoice("Invoice", "ABB001", Item<InvoiceItemDTO>("WIDGET", 1, 10m)));
                // Each browse row is a List<object> in the requested field order, so index 0 is
                // DocumentNo.
                List<object> Listed(OrderStatusFetchEnum status) =>
                    api.GetInvoicesByFields(new OrderDataServiceArgs(new List<string> { "DocumentNo" }) { OrderStatus = status }).Select(r => ((List<object>)r)[0]).ToList();

                Assert.Contains(number, Listed(OrderStatusFetchEnum.Completed));
                Assert.DoesNotContain(number, Listed(OrderStatusFetchEnum.NotCompleted));
            }
        }

        // The invoice browse from a sheet whose Account range holds one account lists only that
        // account's documents.
        [Fact]
        public void InvoiceBrowseOfOneAccountListsOnlyItsDocuments()
        {
            using (var container = Build(new InvoicingStandardObjectBindings()))
            {
                var api = Api<IInvoicingAPI>(container);
                var ours = Post(api, Invoice("Invoice", "BRO001", Item<InvoiceItemDTO>("WIDGET", 1, 10m)));
                var theirs = Post(api, Invoice("Invoice", "ABB001", Item<InvoiceItemDTO>("WIDGET", 1, 10m)));

                // The account filter is given the account reference, and only the DocumentNo
                // column is asked for.
                var listed = api.GetInvoicesByFields(new OrderDataServiceArgs(new List<string> { "DocumentNo" }) { AccountName = "BRO001" })
                    .Select(r => ((List<object>)r)[0]).ToList();

                Assert.Contains(ours, listed);
                Assert.DoesNotContain(theirs, listed);
            }
        }

        // A number with no invoice is passed over and the rest of the batch still prints.
        [Fact]
        public void PrintedInvoiceIsWrittenAsAReportAndShowsPrinted()
        {
            using (var container = Build(new InvoicingStandardObjectBindings()))
            {
                var api = Api<IInvoicingAPI>(container);
                // 100 × 0.1 gives a 10 net line.
                var number = Post(api, Invoice("Invoice", "BRO001", Item<InvoiceItemDTO>("BOLT", 100, 0.1m)));
                Assert.Contains("SOP Invoice", api.GetInvoicePrintLayouts());

                // The number that does not exist comes first in the list. PrintDocument still
                // returns true, and the real invoice after it is printed.
                Assert.True(api.PrintDocument(new PrintDocumentsDTO("SOP Invoice", "SOP Credit Note", false, new List<InvoiceFetchDTO> { new InvoiceFetchDTO("NOSUCH", "Invoice"), new InvoiceFetchDTO(number, "Invoice") })));

                // Report.LastFile names the most recent report file; its text has to carry this
                // document's number.
                Assert.Contains("DocumentNo=" + number, File.ReadAllText(Report.LastFile));
                Assert.Equal("Printed", api.GetDocumentPrintStatus(new InvoiceDTO { DocumentNo = number, DocumentType = "Invoice" }));
            }
        }

        [Fact]
        public void UnknownDocumentTypeAndUnlicensedSaveAreRefused()
        {
            using (var container = Build(new InvoicingStandardObjectBindings()))
            {
                // An unknown document type comes back as a row error, not an exception, and its
                // description names the type.
                var saved = Api<IInvoicingAPI>(container).Save(Batch(new InvoiceBaseDTO(), Invoice("Proforma", "ABB001", Item<InvoiceItemDTO>("WIDGET", 1))));

                Assert.Equal(new[] { "InvalidDocumentType" }, saved.ErrorList.Select(e => e.MessageId));
                Assert.Contains("Proforma", saved.ErrorList.Single().Description);
            }

            // A second container with a refusing licence. Unlike the bad type, this refusal throws
            // before any row is reported.
            var licence = new OrderLicence { Summary = new LicenceDataDTO { IsLicenced = false } };
            using (var container = Build(new InvoicingStandardObjectBindings(), licence))
            {
                var ex = Assert.Throws<LicenceException>(() => Api<IInvoicingAPI>(container).Save(Batch(new InvoiceBaseDTO(), Invoice("Invoice", "ABB001"))));
                Assert.Equal("ES200INVSTPR Error: Product not licenced", ex.Message);
            }
        }
    }
}
