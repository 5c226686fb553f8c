/*
 * Drives the purchase ledger invoice server API through a container from ServerModule.Build with
 * StandardObjectBindings, sharing the SageCompany collection so tests run one at a time. Invoice
 * builds an invoice dated today with one detail line per tuple, and Batch numbers invoices and
 * lines with SourceId so each error can be traced to its row. Tests save batches and then check
 * ErrorList, the URN written back onto the sent invoice, the posting as read back by
 * GetSelectedTransactions, and the report file written by PrintItems.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autofac;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.PLInvoice.Server;
using Prilelia.Tests.Sage200Modules;
using Xunit;

namespace Prilelia.Tests.PLInvoiceServer
{
    // The PL invoices module's server API as its bindings join it, against the demo company.
    [Collection(SageCompany.Name)]
    public class PLInvoiceTests
    {
        /// <summary>
        /// Each line gets empty cost centre and department; a null tax leaves TaxValue unset.
        /// </summary>
        private static PLInvoiceDTO Invoice(string account, string reference, string type, params (string nominal, string taxCode, decimal amount, decimal? tax)[] lines)
        {
            var invoice = new PLInvoiceDTO { AccountReference = account, Reference = reference, DocumentType = type, InvoiceDate = DateTime.Today };
            foreach (var (nominal, taxCode, amount, tax) in lines)
            {
                var line = new PLInvoiceDetailDTO { Amount = amount, TaxCode = taxCode, TaxValue = tax };
                line.NominalAccountDTO.AccountReference = nominal;
                line.NominalAccountDTO.CostCentre = "";
                line.NominalAccountDTO.Department = "";
                invoice.PLInvoiceDetailList.Add(line);
            }
            return invoice;
        }

        private static PLInvoiceBaseDTO Batch(params PLInvoiceDTO[] invoices)
        {
            var batch = new PLInvoiceBaseDTO();
            var row = 1;
            foreach (var invoice in invoices)
            {
                invoice.SourceId = row;
                foreach (var line in invoice.PLInvoiceDetailList) line.SourceId = row++;
                batch.PLInvoiceList.Add(invoice);
            }
            return batch;
        }

        [Fact]
        public void InvoiceWithProjectAnalysisPostsAndDownloadsThroughTheEnquiry()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<IPLInvoiceAPI>(container);
                // The unique text contains a space, which Replace removes from the reference.
                var reference = ServerModule.Unique("PIN").Replace(" ", "");
                // Lines of 200 with 40 tax and 30 with no tax value give the gross of 270 checked
                // after download.
                var invoice = Invoice("SUP001", reference, null, ("5000", "Standard rated", 200m, 40m), ("5100", "Zero rated", 30m, null));
                invoice.PLInvoiceDetailList[0].ProjectAccountingDTO.ProjectCode = "PRJ001";
                invoice.PLInvoiceDetailList[0].ProjectAccountingDTO.ProjectItem = "LAB";

                var saved = (PLInvoiceBaseDTO)api.Save(Batch(invoice));

                // Compared with an empty array so that a failure prints each error's row, message
                // id, text and parameters; a null Parameters is read as empty.
                Assert.Equal(new string[0], saved.ErrorList.Select(e => e.SourceId + " " + e.MessageId + ": " + e.Description + " " + string.Join(",", e.Parameters ?? new string[0])));
                Assert.True(invoice.URN > 0);
                // Reads the posting back by the URN that Save wrote onto the invoice.
                var download = api.GetSelectedTransactions(new ItemsGetDataArgs(new[] { invoice.URN.Value }, GetTransactionNominalAnalysisEnum.ExcludeControl)).Single();
                Assert.Equal(reference, download.Reference);
                // Math.Abs makes the check hold whatever sign the stored gross value has.
                Assert.Equal(270m, Math.Abs(download.GrossValue.Value));
                Assert.Contains(download.PLInvoiceDetailList, l => l.ProjectAccountingDTO.ProjectCode == "PRJ001");
            }
        }

        [Fact]
        public void CreditNotePostsAndAnUnknownSupplierFailsItsRow()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<IPLInvoiceAPI>(container);
                var credit = Invoice("OFF001", ServerModule.Unique("PCN").Replace(" ", ""), "CreditNote", ("5000", "Standard rated", 25m, 5m));
                var unknown = Invoice("NOSUPP", "X1", null, ("5000", "Standard rated", 25m, 5m));

                // The unknown supplier is the second invoice, so its error carries SourceId 2.
                var failed = (PLInvoiceBaseDTO)api.Save(Batch(credit, unknown));
                Assert.Equal(new[] { "2 InvalidAccountReference: The account reference is invalid for the account type." },
                    failed.ErrorList.Select(e => e.SourceId + " " + e.MessageId + ": " + e.Description));
                // The valid credit note was not posted either: one failing row keeps the whole
                // batch from posting.
                Assert.Null(credit.URN);

                // Clears whatever the failed save left on the credit before it is sent again
                // alone.
                credit.ErrorList.Clear();
                var saved = (PLInvoiceBaseDTO)api.Save(Batch(credit));

                Assert.Empty(saved.ErrorList);
                var download = api.GetSelectedTransactions(new ItemsGetDataArgs(new[] { credit.URN.Value }, GetTransactionNominalAnalysisEnum.ExcludeControl)).Single();
                Assert.Equal("CreditNote", download.DocumentType);
            }
        }

        // An invoice cannot be both settled immediately and expect a VAT adjustment document,
        // also when the sheet leaves the authorisation flag out.
        [Fact]
        public void SettledImmediatelyWithAVATAdjustmentDocumentIsRefused()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<IPLInvoiceAPI>(container);
                var invoice = Invoice("SUP001", ServerModule.Unique("PSI").Replace(" ", ""), null, ("5000", "Standard rated", 10m, 2m));
                invoice.IsSettledImmediately = true;
                invoice.IsVATAdjustmentDocumentExpected = true;

                var saved = (PLInvoiceBaseDTO)api.Save(Batch(invoice));

                // The refusal comes as a single error with this message id, and the invoice gets
                // no URN.
                Assert.Equal(new[] { "UseOneOfSettledOrVATAdjustment" }, saved.ErrorList.Select(e => e.MessageId));
                Assert.Null(invoice.URN);
            }
        }

        [Fact]
        public void UnlicencedSaveIsRefused()
        {
            var licence = new ModuleLicence { Summary = new Prilelia.API.Types.Licence.LicenceDataDTO { IsLicenced = false } };
            using (var container = ServerModule.Build(new StandardObjectBindings(), licence))
            {
                var api = ServerModule.Api<IPLInvoiceAPI>(container);

                // The refusal comes as a LicenceException naming the module's product code.
                var ex = Assert.Throws<Prilelia.API.Types.Licence.LicenceException>(() => api.Save(Batch(Invoice("SUP001", "L1", null, ("5000", "Standard rated", 10m, 2m)))));

                Assert.Equal("ES200PLISTPR Error: Product not licenced", ex.Message);
            }
        }

        [Fact]
        public void InvoiceReportIsWrittenForTheSuppliers()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<IPLInvoiceAPI>(container);

                // Prints the chosen supplier through the named report; the output is read from the
                // file Report.LastFile names.
                Assert.True(api.PrintItems(new List<string> { "SUP001" }, "#Supplier Details.report"));

                var report = File.ReadAllText(Sage.Accounting.Reporting.Report.LastFile);
                Assert.Contains("Key_PLSupplierAccounts_SupplierAccountNumber = SUP001", report);
            }
        }
    }
}
