/*
 * Tests the purchase invoice service on a sheet laid out by AddInvoiceRanges. From the assertions,
 * A to C hold the header (account, reference, date), D to F the invoice totals, and G to J one
 * line each (nominal, amount, tax code, tax). Validate reads the rows into a PLInvoiceDTO tree.
 * CopyDTOPartiallyToSheet writes computed values back to the rows they were read from.
 * DownloadInvoices asks f.API for transactions, which f.API records in Fetches, and writes them to
 * the sheet. The Invoice helper builds the transactions the API hands back.
 */
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Excelerator.Sage200.Services.PLInvoice;
using Xunit;

namespace Prilelia.Tests.Sage200
{
    // The invoice sheet service (032) reading the sheet into invoices and writing posted
    // invoices back, through the program's own spreadsheet objects on the Excel stand-in.
    [Collection(Sage200Sheet.Collection)]
    public class LedgerServiceTests
    {
        /// <summary>
        /// Each (Amount, Tax) pair becomes one line on nominal 4000, with the doubles cast to
        /// decimal; passing no pairs gives a header-only invoice.
        /// </summary>
        private static PLInvoiceDTO Invoice(string account, string reference, string documentType, params (double Amount, double Tax)[] lines)
        {
            var invoice = new PLInvoiceDTO { AccountReference = account, Reference = reference, DocumentType = documentType };
            foreach (var (amount, tax) in lines)
            {
                var line = new PLInvoiceDetailDTO { Amount = (decimal)amount, TaxValue = (decimal)tax };
                line.NominalAccountDTO.AccountReference = "4000";
                invoice.Children.AddChild(line);
            }
            return invoice;
        }

        [Fact]
        public void Validate_ReadsEachInvoiceWithItsLines_AndAsksForTheDuplicateReferenceCheck()
        {
            var options = new InvoiceOptions();
            // The option is the string "True"; Validate turns it into a flag on every invoice.
            options.Defaults["CheckForDuplicateReference"] = "True";
            using (var f = new Sage200Sheet(options))
            {
                f.AddInvoiceRanges();
                // Row 3 has no header cells, so its line joins INV1; row 4 starts INV2 because A4
                // is filled.
                f.Set("A2", "SUP1"); f.Set("B2", "INV1"); f.Set("C2", "01/02/2024");
                f.Set("G2", "4000"); f.Set("H2", 100.0); f.Set("I2", "1");
                f.Set("G3", "4001"); f.Set("H3", 50.0); f.Set("I3", "1");
                f.Set("A4", "SUP2"); f.Set("B4", "INV2"); f.Set("C4", "02/02/2024");
                f.Set("G4", "4000"); f.Set("H4", 10.0); f.Set("I4", "2");

                var loaded = f.Container.Resolve<PLInvoiceExceleratorService>().Validate(null, null, null, null, "").DataLoaded;

                var invoices = loaded.Children.Cast<PLInvoiceDTO>().ToList();
                Assert.Equal(new[] { "SUP1", "SUP2" }, invoices.Select(x => x.AccountReference));
                Assert.Equal(new[] { "INV1", "INV2" }, invoices.Select(x => x.Reference));
                // INV1 carries the two lines from rows 2 and 3, amounts 100 and 50.
                Assert.Equal(new decimal?[] { 100m, 50m }, invoices[0].Children.Cast<PLInvoiceDetailDTO>().Select(x => x.Amount));
                Assert.Equal("4001", ((PLInvoiceDetailDTO)invoices[0].Children[1]).NominalAccountDTO.AccountReference);
                Assert.Equal("2", ((PLInvoiceDetailDTO)invoices[1].Children[0]).TaxCode);
                // The option sets only the first-reference check; the second-reference check stays
                // false.
                Assert.All(invoices, x => Assert.True(x.CheckReferenceInExistingTransactions));
                Assert.All(invoices, x => Assert.False(x.CheckSecondReferenceInExistingTransactions));
            }
        }

        // Tax calculation (019's LedgerExcelerator) hands the server's result back to the sheet
        // through this: each invoice's totals on the row it was read from, each line's tax on its
        // own row; a line the server gave no tax keeps what was entered.
        [Fact]
        public void CopyDTOPartiallyToSheet_WritesCalculatedTaxToTheRowsTheInvoicesCameFrom()
        {
            using (var f = new Sage200Sheet())
            {
                f.AddInvoiceRanges();
                f.Set("A2", "SUP1"); f.Set("B2", "INV1"); f.Set("C2", "01/02/2024");
                // J cells start at 99, so a tax cell the copy leaves untouched still reads 99.
                f.Set("G2", "4000"); f.Set("H2", 100.0); f.Set("J2", 99.0);
                f.Set("G3", "4001"); f.Set("H3", 50.0); f.Set("J3", 99.0);
                f.Set("A4", "SUP2"); f.Set("B4", "INV2"); f.Set("C4", "02/02/2024");
                f.Set("G4", "4000"); f.Set("H4", 10.0); f.Set("J4", 99.0);
                var service = f.Container.Resolve<PLInvoiceExceleratorService>();
                var invoices = service.Validate(null, null, null, null, "").DataLoaded.Children.Cast<PLInvoiceDTO>().ToList();
                foreach (var invoice in invoices)
                {
                    var lines = invoice.Children.Cast<PLInvoiceDetailDTO>().ToList();
                    // At 20% tax, INV1's lines of 100 and 50 get 20 and 10, giving goods 150, tax
                    // 30 and gross 180; INV2's single 10 line gets 2, giving 10, 2 and 12.
                    lines.ForEach(x => x.TaxValue = x.Amount * 0.2m);
                    invoice.GoodsValue = lines.Sum(x => x.Amount);
                    invoice.TaxValue = lines.Sum(x => x.TaxValue);
                    invoice.GrossValue = invoice.GoodsValue + invoice.TaxValue;
                }
                ((PLInvoiceDetailDTO)invoices[0].Children[1]).TaxValue = null;

                service.CopyDTOPartiallyToSheet(invoices);

                // Totals go only to each invoice's first row; row 3 is a line row, so D3 to F3
                // stay empty.
                Assert.Equal(new object[] { 150.0, null, 10.0 }, new[] { f.Get("D2"), f.Get("D3"), f.Get("D4") });
                Assert.Equal(new object[] { 30.0, null, 2.0 }, new[] { f.Get("E2"), f.Get("E3"), f.Get("E4") });
                Assert.Equal(new object[] { 180.0, null, 12.0 }, new[] { f.Get("F2"), f.Get("F3"), f.Get("F4") });
                // J2 and J4 take the computed tax; J3 keeps 99 because its line's tax is null.
                Assert.Equal(new object[] { 20.0, 99.0, 2.0 }, new[] { f.Get("J2"), f.Get("J3"), f.Get("J4") });
            }
        }

        [Fact]
        public void DownloadInvoices_WritesInvoicesAndLines_WithPurchaseInvoicesSignReversed()
        {
            using (var f = new Sage200Sheet())
            {
                f.AddInvoiceRanges();
                // INV1 has two lines and CRN1 one, so the download needs three rows.
                f.API.Transactions.Add(Invoice("SUP1", "INV1", "Invoice", (100, 20), (50, 10)));
                f.API.Transactions.Add(Invoice("SUP2", "CRN1", "CreditNote", (30, 6)));

                var errors = f.Container.Resolve<PLInvoiceExceleratorService>()
                    .DownloadInvoices(new List<long> { 7, 8 }, f.API, true, true);

                Assert.Null(errors);
                // One fetch carries both ids, and the true flags ask for nominal analysis without
                // control-account postings.
                Assert.Equal(new object[] { 7L, 8L }, f.API.Fetches.Single().GetTheseCodes);
                Assert.Equal(GetTransactionNominalAnalysisEnum.ForceGetNotControlAccountPostings, f.API.Fetches.Single().GetTransactionNominalAnalysis);
                // Header cells are written once per invoice, on its first line's row; row 3 is
                // INV1's second line, so A3 and B3 stay empty.
                Assert.Equal(new object[] { "SUP1", null, "SUP2" }, new[] { f.Get("A2"), f.Get("A3"), f.Get("A4") });
                Assert.Equal(new object[] { "INV1", null, "CRN1" }, new[] { f.Get("B2"), f.Get("B3"), f.Get("B4") });
                // The invoice's amounts and tax come out negated (100 becomes -100, 20 becomes
                // -20), while the credit note keeps its signs (30 and 6).
                Assert.Equal(new object[] { -100.0, -50.0, 30.0 }, new[] { f.Get("H2"), f.Get("H3"), f.Get("H4") });
                Assert.Equal(new object[] { -20.0, -10.0, 6.0 }, new[] { f.Get("J2"), f.Get("J3"), f.Get("J4") });
            }
        }

        [Fact]
        public void DownloadInvoices_OnAHeaderOnlySheet_AsksForNoAnalysisAndWritesOneRowAnInvoice()
        {
            using (var f = new Sage200Sheet())
            {
                // Only header ranges exist, down to row 5, with no line columns.
                f.AddRange("PLInvoiceDTO.AccountReference", "$A$2:$A$5");
                f.AddRange("PLInvoiceDTO.Reference", "$B$2:$B$5");
                f.AddRange("PLInvoiceDTO.InvoiceDate", "$C$2:$C$5");
                f.API.Transactions.Add(Invoice("SUP1", "INV1", "Invoice"));
                f.API.Transactions.Add(Invoice("SUP2", "INV2", "Invoice"));

                f.Container.Resolve<PLInvoiceExceleratorService>().DownloadInvoices(new List<long> { 7, 8 }, f.API, false, false);

                // With false flags the fetch skips nominal analysis; two invoices fill B2 and B3
                // and leave B4 empty.
                Assert.Equal(GetTransactionNominalAnalysisEnum.DoNotGetNominalAnalysis, f.API.Fetches.Single().GetTransactionNominalAnalysis);
                Assert.Equal(new object[] { "INV1", "INV2", null }, new[] { f.Get("B2"), f.Get("B3"), f.Get("B4") });
            }
        }

        [Fact]
        public void DownloadInvoices_WithAMandatoryRangeMissing_ReturnsTheRangeErrorAndFetchesNothing()
        {
            using (var f = new Sage200Sheet())
            {
                // The AccountReference range is left out; it is the mandatory range the service
                // reports as missing.
                f.AddRange("PLInvoiceDTO.Reference", "$B$2:$B$5");
                f.AddRange("PLInvoiceDTO.InvoiceDate", "$C$2:$C$5");
                f.AddRange("PLInvoiceDetailDTO.NominalAccountDTO.AccountReference", "$G$2:$G$5");
                f.API.Transactions.Add(Invoice("SUP1", "INV1", "Invoice", (100, 20)));

                var errors = f.Container.Resolve<PLInvoiceExceleratorService>().DownloadInvoices(new List<long> { 7 }, f.API, false, false);

                // The range check fails before any fetch, so nothing is requested and the sheet
                // stays blank.
                Assert.Equal("MandatoryRangeMissing", errors.Single().MessageId);
                Assert.Empty(f.API.Fetches);
                Assert.Null(f.Get("B2"));
            }
        }
    }
}
