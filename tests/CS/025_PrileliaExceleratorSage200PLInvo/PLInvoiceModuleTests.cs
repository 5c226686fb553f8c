/*
 * Runs the PL invoices module through a ModuleScope. Sheet names ten invoice ranges, and Invoice
 * writes one invoice on row 2 with a single line for the given supplier: nominal 5000, net 200,
 * tax 40, project PRJ001 item LAB. The first test posts it, reads it back with
 * GetSelectedTransactions, clears the sheet and downloads it again through the module's service.
 * The second checks that an unknown supplier is refused on its row.
 */
using System;
using System.Globalization;
using System.Linq;
using Autofac;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.PLInvoice;
using Prilelia.Excelerator.Sage200.Services.PLInvoice;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.PLInvoice.Server;
using Prilelia.Tests.Sage200Modules;
using Xunit;

namespace Prilelia.Tests.Sage200Fin
{
    // The PL invoices module (025) as PLInvoiceExceleratorObjectBindings joins its sheet service,
    // layout and options, over its server (064) on the demo company.
    [Collection(SageCompany.Name)]
    public class PLInvoiceModuleTests
    {
        private static ModuleScope Sheet()
        {
            var f = new ModuleScope(new StandardObjectBindings(), builder =>
            {
                // A new options service is built on each resolve.
                builder.Register(c => new PLInvoiceOptionsService()).As<IOptionsConfigurationService>();
                // Registered as itself too, so the test can resolve the concrete service to call
                // DownloadInvoices.
                builder.RegisterType<PLInvoiceExceleratorService>().AsSelf().As<ExceleratorServicesBase>();
                builder.Register<IExcelMetaDataSource>(c =>
                {
                    var sageApp = c.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();
                    return new PLInvoiceExcelMetaDataSource(c.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
                });
            });
            f.AddRange("PLInvoiceDTO.AccountReference", "$A$2:$A$5");
            f.AddRange("PLInvoiceDTO.Reference", "$B$2:$B$5");
            f.AddRange("PLInvoiceDTO.InvoiceDate", "$C$2:$C$5");
            f.AddRange("PLInvoiceDetailDTO.NominalAccountDTO.AccountReference", "$D$2:$D$5");
            f.AddRange("PLInvoiceDetailDTO.Amount", "$E$2:$E$5");
            f.AddRange("PLInvoiceDetailDTO.TaxCode", "$F$2:$F$5");
            f.AddRange("PLInvoiceDetailDTO.TaxValue", "$G$2:$G$5");
            f.AddRange("PLInvoiceDetailDTO.ProjectAccountingDTO.ProjectCode", "$H$2:$H$5");
            f.AddRange("PLInvoiceDetailDTO.ProjectAccountingDTO.ProjectItem", "$I$2:$I$5");
            f.AddRange("PLInvoiceDTO.URN", "$J$2:$J$5");
            return f;
        }

        private static string Invoice(ModuleScope f, string account)
        {
            // Spaces are stripped from the unique reference before it goes on the sheet.
            var reference = ServerModule.Unique("PI").Replace(" ", "");
            f.Set("A2", account); f.Set("B2", reference); f.Set("C2", DateTime.Today);
            f.Set("D2", "5000"); f.Set("E2", 200.0); f.Set("F2", "Standard rated"); f.Set("G2", 40.0); f.Set("H2", "PRJ001"); f.Set("I2", "LAB");
            return reference;
        }

        /// <summary>
        /// Invariant culture keeps numbers and the URN comparable on any locale.
        /// </summary>
        private static string Text(object value) => Convert.ToString(value, CultureInfo.InvariantCulture);

        // Posted with its tax and project analysis, the invoice comes back through the
        // transaction enquiry onto the cleared sheet as typed (the tax control account is no line
        // of its own): the enquiry's reverse sign option turns a purchase invoice's lines, posted
        // as credits, back to their typed amounts.
        [Fact]
        public void SaveBatch_PostsTheInvoice_AndDownloadPurchaseInvoicePutsItBack()
        {
            using (var f = Sheet())
            {
                var reference = Invoice(f, "SUP001");
                var api = f.Api<IPLInvoiceAPI>();

                var saved = (PLInvoiceBaseDTO)f.Save();

                Assert.Empty(saved.ErrorList);
                var urn = saved.PLInvoiceList.Single().URN.Value;
                // ExcludeControl leaves the tax control posting out of the returned lines.
                var posted = api.GetSelectedTransactions(new ItemsGetDataArgs(new[] { urn }, GetTransactionNominalAnalysisEnum.ExcludeControl)).Single();
                // 240 is the 200 net plus 40 tax; Math.Abs lets the check hold whichever sign the
                // gross has.
                Assert.Equal(("SUP001", reference, 240m), (posted.AccountReference, posted.Reference, Math.Abs(posted.GrossValue.Value)));
                Assert.Contains(posted.PLInvoiceDetailList, l => l.ProjectAccountingDTO.ProjectCode == "PRJ001");

                f.SheetIO.ClearAllRanges();
                // The test expects null back from a successful download.
                Assert.Null(f.Container.Resolve<PLInvoiceExceleratorService>().DownloadInvoices(new[] { urn }.ToList(), api, true, true));

                Assert.Equal(new[] { "SUP001", reference, Text(urn) }, new[] { "A2", "B2", "J2" }.Select(c => Text(f.Get(c))));
                // Row 3 must be empty: three empty texts joined by spaces give "  ", so only the
                // one line was downloaded.
                Assert.Equal(new[] { "5000 200 PRJ001", "  " }, Enumerable.Range(2, 2).Select(r => Text(f.Get("D" + r)) + " " + Text(f.Get("E" + r)) + " " + Text(f.Get("H" + r))));
            }
        }

        // A harmless mistake comes back against its row, and nothing is posted.
        [Fact]
        public void SaveBatch_AnUnknownSupplier_FailsOnItsRow()
        {
            using (var f = Sheet())
            {
                Invoice(f, "ZZZ999");

                var saved = (PLInvoiceBaseDTO)f.Save();

                // A single error, against SourceId 1, the invoice's first row.
                Assert.Equal(new[] { "1 InvalidAccountReference" }, saved.ErrorList.Select(e => e.SourceId + " " + e.MessageId));
                // A null URN shows the invoice was not posted.
                Assert.Null(saved.PLInvoiceList.Single().URN);
            }
        }
    }
}
