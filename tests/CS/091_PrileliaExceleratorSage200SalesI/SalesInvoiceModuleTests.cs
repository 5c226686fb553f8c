using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.SalesInvoice;
using Prilelia.Excelerator.Sage200.Services.SalesInvoice;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.SLInvoices.Server;
using Prilelia.Tests.Sage200Modules;
using Xunit;

namespace Prilelia.Tests.Sage200Fin
{
    // The SL invoice module's options, kept under the tests' own application name.
    public class SalesInvoiceOptions : SalesInvoiceOptionsService
    {
        public readonly Dictionary<string, string> Defaults = new Dictionary<string, string>();

        protected override string ApplicationName => "Sage200SalesInvoiceTests";

        protected override OptionDefinitionList OptionDefinitions() => ModuleScope.WithDefaults(base.OptionDefinitions(), Defaults);
    }

    // The SL invoices module (091) as SalesInvoiceObjectBindings joins its sheet service, layout
    // and options, over its server (071) on the demo company.
    [Collection(SageCompany.Name)]
    public class SalesInvoiceModuleTests
    {
        private readonly SalesInvoiceOptions _options = new SalesInvoiceOptions();

        private ModuleScope Sheet()
        {
            var f = new ModuleScope(new StandardObjectBindings(), builder =>
            {
                builder.RegisterInstance(_options).As<IOptionsConfigurationService>();
                builder.RegisterType<SLInvoiceExceleratorService>().AsSelf().As<ExceleratorServicesBase>();
                builder.Register<IExcelMetaDataSource>(c =>
                {
                    var sageApp = c.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();
                    return new SLInvoiceExcelMetadataSource(c.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
                });
            });
            f.AddRange("SalesInvoiceDTO.AccountReference", "$A$2:$A$5");
            f.AddRange("SalesInvoiceDTO.Reference", "$B$2:$B$5");
            f.AddRange("SalesInvoiceDTO.InvoiceDate", "$C$2:$C$5");
            f.AddRange("SalesInvoiceDTO.DocumentType", "$D$2:$D$5");
            f.AddRange("SalesInvoiceDTO.GoodsValue", "$E$2:$E$5");
            f.AddRange("SalesInvoiceDTO.TaxValue", "$F$2:$F$5");
            f.AddRange("SalesInvoiceDTO.GrossValue", "$G$2:$G$5");
            f.AddRange("SalesInvoiceDetailDTO.NominalAccountDTO.AccountReference", "$H$2:$H$5");
            f.AddRange("SalesInvoiceDetailDTO.Amount", "$I$2:$I$5");
            f.AddRange("SalesInvoiceDetailDTO.TaxCode", "$J$2:$J$5");
            f.AddRange("SalesInvoiceDetailDTO.TaxValue", "$K$2:$K$5");
            f.AddRange("SalesInvoiceDTO.URN", "$L$2:$L$5");
            return f;
        }

        private static string Invoice(ModuleScope f, int row, string account, string type, params (string Nominal, double Amount, double? Tax)[] lines)
        {
            var reference = ServerModule.Unique("SI").Replace(" ", "");
            f.Set("A" + row, account); f.Set("B" + row, reference); f.Set("C" + row, DateTime.Today); f.Set("D" + row, type);
            foreach (var (nominal, amount, tax) in lines)
            {
                f.Set("H" + row, nominal); f.Set("I" + row, amount); f.Set("J" + row, "Standard rated"); f.Set("K" + row, tax);
                row++;
            }
            return reference;
        }

        [Fact]
        public void SaveBatch_PostsTheInvoiceToTheCustomersAccount()
        {
            using (var f = Sheet())
            {
                var reference = Invoice(f, 2, "ABB001", "Invoice", ("4000", 100.0, 20.0), ("4010", 50.0, 10.0));
                var api = f.Api<ISalesInvoiceAPI>();

                var saved = (SalesInvoiceBaseDTO)f.Save();

                Assert.Empty(saved.ErrorList);
                var urn = saved.SalesInvoiceList.Single().URN.Value;
                var posted = api.GetSelectedTransactions(new ItemsGetDataArgs(new[] { urn }, GetTransactionNominalAnalysisEnum.ExcludeControl)).Single();
                Assert.Equal(("ABB001", reference, 180m), (posted.AccountReference, posted.Reference, posted.GrossValue.Value));
            }
        }

        // As the module calculates the values: the sheet read, the tax worked out by the server
        // and written back to the rows the invoice and its lines came from, nothing posted.
        [Fact]
        public void CalculateTax_WritesTheTaxAtTheRateOfTheCodeToTheSheet()
        {
            using (var f = Sheet())
            {
                Invoice(f, 2, "ABB001", "Invoice", ("4000", 80.0, null), ("4010", 40.0, null));
                f.Set("J3", "Reduced rate");
                var service = f.Container.Resolve<SLInvoiceExceleratorService>();
                Assert.Null(f.RangeIssues());

                var result = f.Api<ISalesInvoiceAPI>().CalculateTax(service.LoadSheet());
                service.CopyDTOPartiallyToSheet(result.Children.Cast<SalesInvoiceDTO>().ToList());

                Assert.Empty(result.ErrorList);
                Assert.Equal(new object[] { 16.0, 2.0, 18.0, 138.0 }, new[] { f.Get("K2"), f.Get("K3"), f.Get("F2"), f.Get("G2") });
                Assert.Null(f.Get("L2"));
            }
        }

        // With the duplicate reference option on, posting an invoice again warns on its row and
        // posts nothing until the user answers; an unknown customer fails on its row.
        [Fact]
        public void SaveBatch_ARepeatedReferenceOrAnUnknownCustomer_IsReportedOnItsRow()
        {
            _options.Defaults["CheckForDuplicateReference"] = "True";
            using (var f = Sheet())
            {
                Invoice(f, 2, "ABB001", "Invoice", ("4000", 10.0, 2.0));
                Assert.Empty(f.Save().ErrorList);

                var again = (SalesInvoiceBaseDTO)f.Save();
                f.Set("A2", "ZZZ999");
                var unknown = f.Save();

                Assert.Equal(new[] { "1 TransactionExists" }, again.ErrorList.OfType<WarningMessageDTO>().Select(e => e.SourceId + " " + e.MessageId));
                Assert.Null(again.SalesInvoiceList.Single().URN);
                Assert.Equal(new[] { "1 InvalidAccountReference" }, unknown.ErrorList.Select(e => e.SourceId + " " + e.MessageId));
            }
        }

        // The invoices picked in the transaction enquiry come onto the sheet, each with its
        // goods, tax and gross and its nominal lines as typed (the tax control account is no line
        // of its own): the enquiry's reverse sign option turns the credit note's lines, posted as
        // credits, back to its typed amounts. The sheet so downloaded saves again.
        [Fact]
        public void DownloadSalesInvoice_PutsThePickedInvoicesOnTheSheetAsTyped()
        {
            using (var f = Sheet())
            {
                var invoice = Invoice(f, 2, "BRO001", "Invoice", ("4000", 250.0, null), ("4010", 12.5, null));
                f.Set("J3", "Zero rated");
                var credit = Invoice(f, 4, "ABB001", "CreditNote", ("4010", 40.0, null));
                var urns = ((SalesInvoiceBaseDTO)f.Save()).SalesInvoiceList.Select(i => i.URN.Value).ToList();
                f.SheetIO.ClearAllRanges();

                var issues = f.Container.Resolve<SLInvoiceExceleratorService>().DownloadInvoices(urns, f.Api<ISalesInvoiceAPI>(), true, true);

                Assert.Null(issues);
                Assert.Equal(new[] { invoice + " 262.5 50 312.5 4000 250 " + urns[0], "    4010 12.5 ", credit + " 40 8 48 4010 40 " + urns[1], "      " },
                    Enumerable.Range(2, 4).Select(r => string.Join(" ", new[] { "B", "E", "F", "G", "H", "I", "L" }.Select(c => Text(f.Get(c + r))))));
                Assert.Empty(f.Save().ErrorList);
            }
        }

        private static string Text(object value) => Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture);
    }
}
