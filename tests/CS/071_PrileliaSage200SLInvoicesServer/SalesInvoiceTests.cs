using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autofac;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.SLInvoices.Server;
using Prilelia.Tests.Sage200Modules;
using Xunit;

namespace Prilelia.Tests.SLInvoicesServer
{
    // The SL invoices module's server API as its bindings join it, against the demo company.
    [Collection(SageCompany.Name)]
    public class SalesInvoiceTests
    {
        private static SalesInvoiceDTO Invoice(string account, string reference, string type, params (string nominal, string taxCode, decimal amount, decimal? tax)[] lines)
        {
            var invoice = new SalesInvoiceDTO { AccountReference = account, Reference = reference, DocumentType = type, InvoiceDate = DateTime.Today };
            foreach (var (nominal, taxCode, amount, tax) in lines)
            {
                var line = new SalesInvoiceDetailDTO { Amount = amount, TaxCode = taxCode, TaxValue = tax };
                line.NominalAccountDTO.AccountReference = nominal;
                line.NominalAccountDTO.CostCentre = "";
                line.NominalAccountDTO.Department = "";
                invoice.SalesInvoiceDetailList.Add(line);
            }
            return invoice;
        }

        private static SalesInvoiceBaseDTO Batch(params SalesInvoiceDTO[] invoices)
        {
            var batch = new SalesInvoiceBaseDTO();
            var row = 1;
            foreach (var invoice in invoices)
            {
                invoice.SourceId = row;
                foreach (var line in invoice.SalesInvoiceDetailList) line.SourceId = row++;
                batch.SalesInvoiceList.Add(invoice);
            }
            return batch;
        }

        [Fact]
        public void InvoicePostsReadsBackItsUrnAndDownloadsThroughTheEnquiry()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<ISalesInvoiceAPI>(container);
                var reference = ServerModule.Unique("INV").Replace(" ", "");

                var saved = (SalesInvoiceBaseDTO)api.Save(Batch(Invoice("ABB001", reference, null, ("4000", "Standard rated", 100m, 20m))));

                Assert.Empty(saved.ErrorList);
                var invoice = saved.SalesInvoiceList.Single();
                Assert.True(invoice.URN > 0);

                var download = api.GetSelectedTransactions(new ItemsGetDataArgs(new[] { invoice.URN.Value }, GetTransactionNominalAnalysisEnum.ExcludeControl)).Single();
                Assert.Equal(reference, download.Reference);
                Assert.Equal(120m, download.GrossValue);
            }
        }
    
        [Fact]
        public void CreditNoteWithProjectAnalysisPostsAgainstTheAccount()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<ISalesInvoiceAPI>(container);
                var credit = Invoice("BRO001", ServerModule.Unique("CRN").Replace(" ", ""), "CreditNote", ("4010", "Standard rated", 50m, 10m));
                credit.SalesInvoiceDetailList[0].ProjectAccountingDTO.ProjectCode = "PRJ001";
                credit.SalesInvoiceDetailList[0].ProjectAccountingDTO.ProjectItem = "LAB";

                var saved = (SalesInvoiceBaseDTO)api.Save(Batch(credit));

                Assert.Empty(saved.ErrorList);
                var download = api.GetSelectedTransactions(new ItemsGetDataArgs(new[] { credit.URN.Value }, GetTransactionNominalAnalysisEnum.ExcludeControl)).Single();
                Assert.Equal("CreditNote", download.DocumentType);
                Assert.Equal(60m, Math.Abs(download.GrossValue.Value));
                Assert.Contains(download.SalesInvoiceDetailList, l => l.ProjectAccountingDTO.ProjectCode == "PRJ001");
            }
        }

        [Fact]
        public void CalculateTaxFillsTheTaxAtTheRateOfTheCode()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<ISalesInvoiceAPI>(container);
                var invoice = Invoice("ABB001", "CALC1", null, ("4000", "Standard rated", 80m, null), ("4010", "Reduced rate", 40m, null));

                var result = (SalesInvoiceBaseDTO)api.CalculateTax(Batch(invoice));

                Assert.Empty(result.ErrorList);
                Assert.Equal(new decimal?[] { 16m, 2m }, invoice.SalesInvoiceDetailList.Select(l => l.TaxValue));
                Assert.Equal(138m, invoice.GrossValue);
                Assert.Null(invoice.URN);
            }
        }

        [Fact]
        public void RepeatedReferenceUnknownAccountAndBadTaxCodeFailPerRow()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<ISalesInvoiceAPI>(container);
                var reference = ServerModule.Unique("DUP").Replace(" ", "");
                var first = Invoice("ABB001", reference, null, ("4000", "Standard rated", 10m, 2m));
                var again = Invoice("ABB001", reference, null, ("4000", "Standard rated", 10m, 2m));
                again.CheckReferenceInExistingTransactions = true;
                var unknown = Invoice("ZZZ999", "X1", null, ("4000", "Standard rated", 10m, 2m));
                var badTax = Invoice("ABB001", "X2", null, ("4000", "No such code", 10m, 2m));
                var batch = Batch(first, again, unknown, badTax);
                batch.ContinueSaveAfterError = true;

                var saved = (SalesInvoiceBaseDTO)api.Save(batch);

                var errors = saved.ErrorList.Select(e => e.SourceId + " " + e.MessageId).ToList();
                Assert.Equal(new[] { "2 DuplicateReferenceExistsInSheet", "3 InvalidAccountReference", "4 InvalidTaxCode" }, errors);
                // A batch with a failure posts nothing, not even its valid invoice.
                Assert.All(saved.SalesInvoiceList, i => Assert.Null(i.URN));
            }
        }

        [Fact]
        public void UnlicencedSaveIsRefused()
        {
            var licence = new ModuleLicence { Summary = new Prilelia.API.Types.Licence.LicenceDataDTO { IsLicenced = false } };
            using (var container = ServerModule.Build(new StandardObjectBindings(), licence))
            {
                var api = ServerModule.Api<ISalesInvoiceAPI>(container);

                var ex = Assert.Throws<Prilelia.API.Types.Licence.LicenceException>(() => api.Save(Batch(Invoice("ABB001", "L1", null, ("4000", "Standard rated", 10m, 2m)))));

                Assert.Equal("ES200SLISTPR Error: Product not licenced", ex.Message);
            }
        }

        [Fact]
        public void InvoiceReportIsWrittenForTheCustomers()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<ISalesInvoiceAPI>(container);

                Assert.True(api.PrintItems(new List<string> { "ABB001" }, "#Statement.report"));

                var report = File.ReadAllText(Sage.Accounting.Reporting.Report.LastFile);
                Assert.Contains("Report: Statement.report", report);
                Assert.Contains("Key_SLCustomerAccounts_CustomerAccountNumber = ABB001", report);
            }
        }
    }
}
