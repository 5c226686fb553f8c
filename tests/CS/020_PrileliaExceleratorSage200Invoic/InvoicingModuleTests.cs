/*
 * Posts, downloads and rejects invoicing documents through the invoicing module on an order sheet.
 * Sheet adds the module's options, metadata source, service, module object and print to the
 * sheet's container. It also adds a DocumentPicker that fetches invoices from the API by number.
 * It lays out header ranges in A to C and line ranges in D to H over rows 2 to 5. Document fills
 * one row as a one-line document and leaves B blank for the number the server gives.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Invoicing;
using Prilelia.Excelerator.Sage200.Services.Invoicing;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Sage200.UI.Invoicing;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Invoicing.Server;
using Prilelia.Tests.OrderClients;
using Xunit;

namespace Prilelia.Tests.InvoicingClient
{
    // The invoicing module (020) as InvoicingObjectBindings joins it, over its server (060): the
    // pick lists are windows, so the download picker picks the numbers a test gives (as the invoice
    // browse fetches them, by number with a blank type read as an invoice). PrintDocument opens
    // the print list (a WPF window) and cannot run under Mono; 060's tests print through the server.
    [Collection("Sage 200 company")]
    public class InvoicingModuleTests
    {
        private OrderSheet Sheet()
        {
            var sheet = new OrderSheet(new InvoicingStandardObjectBindings(), builder =>
            {
                // One options service per scope, shared by the metadata source and the service.
                builder.RegisterType<InvoicingOptionsService>().As<IOptionsConfigurationService>().InstancePerLifetimeScope();
                builder.Register<IExcelMetaDataSource>(c =>
                {
                    // The application is resolved once, while SageVersion is read each time the
                    // version lambda runs.
                    var app = c.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();
                    return new InvoicingExcelMetadataSource(c.Resolve<IOptionsConfigurationService>(), () => app.SageVersion);
                });
                builder.RegisterType<InvoicingExceleratorService>().As<ExceleratorServicesBase>();
                // The second argument throws whenever it is called. The module is registered both
                // as itself and as ExceleratorBase, with one instance per scope, so both types
                // give the same object in a test.
                builder.Register(c => new InvoicingExcelerator(c.Resolve<IOrderExceleratorServiceAggregate>(), (documents, fromSheet) => throw new NotSupportedException())).AsSelf().As<ExceleratorBase>().InstancePerLifetimeScope();
                builder.Register(c =>
                {
                    var api = c.Resolve<IInvoicingAPI>();
                    // Each number becomes an InvoiceFetchDTO with a blank type.
                    return new DocumentPicker(args => api.GetInvoices(new OrderDataServiceArgs(args.GetTheseCodes.Select(x => (object)new InvoiceFetchDTO((string)x, "")).ToList(), false)),
                        c.Resolve<ISpreadsheetIOAPI>());
                }).AsSelf().As<IOrder>().SingleInstance();
                builder.RegisterType<InvoicingItemPrint>().As<IItemPrint>();
            });
            sheet.AddRange("InvoiceDTO.Account", "$A$2:$A$5", true);
            sheet.AddRange("InvoiceDTO.DocumentNo", "$B$2:$B$5", true);
            sheet.AddRange("InvoiceDTO.DocumentType", "$C$2:$C$5", true);
            sheet.AddRange("InvoiceItemDTO.Code", "$D$2:$D$5", true);
            sheet.AddRange("InvoiceItemDTO.Warehouse", "$E$2:$E$5", true);
            sheet.AddRange("InvoiceItemDTO.LineQuantity", "$F$2:$F$5");
            sheet.AddRange("InvoiceItemDTO.UnitPrice", "$G$2:$G$5");
            sheet.AddRange("InvoiceItemDTO.LineNet", "$H$2:$H$5");
            return sheet;
        }

        private static void Document(OrderSheet f, int row, string type, string account, string code, double quantity, double price)
        {
            // B is left blank, and every line uses the warehouse "Home".
            f.Set("A" + row, account); f.Set("C" + row, type);
            f.Set("D" + row, code); f.Set("E" + row, "Home"); f.Set("F" + row, quantity); f.Set("G" + row, price);
        }

        // An invoice and a credit note on the sheet are posted, each writing its number and type
        // back to its row.
        [Fact]
        public void SaveBatch_PostsTheInvoiceAndTheCreditNote_AndWritesTheirNumbersAndTypesBack()
        {
            using (var f = Sheet())
            {
                Document(f, 2, "Invoice", "ABB001", "WIDGET", 2, 10);
                Document(f, 3, "CreditNote", "ABB001", "WIDGET", 1, 10);

                f.Module<ExceleratorBase>().SaveBatch();

                // No faults were reported for either row.
                Assert.Empty(f.User.Faults);
                Assert.Equal(new object[] { "Invoice", "CreditNote" }, new[] { f.Get("C2"), f.Get("C3") });
                var api = f.Module<IInvoicingAPI>();
                // The credit note is fetched by the number written to B3, with its type given; its
                // one line is 1 × 10 = 10.
                var credit = (InvoiceDTO)api.GetInvoices(new OrderDataServiceArgs(new List<object> { new InvoiceFetchDTO((string)f.Get("B3"), "CreditNote") }, false)).Single();
                Assert.Equal(10m, credit.InvoiceItemList.Single().LineNet);
            }
        }

        [Fact]
        public void DownloadInvoice_PutsThePickedInvoiceOnTheSheet()
        {
            using (var f = Sheet())
            {
                // A quantity of 100 at 0.1 gives a LineNet of 10, which the download writes to H2.
                Document(f, 2, "Invoice", "BRO001", "BOLT", 100, 0.1);
                var excelerator = f.Module<InvoicingExcelerator>();
                excelerator.SaveBatch();
                var number = (string)f.Get("B2");
                // Clears the posted row so the download fills an empty sheet.
                excelerator.ClearAllRanges();
                // The picker will return only this number when the download asks.
                f.Module<DocumentPicker>().Numbers.Add(number);

                excelerator.DownloadInvoice();

                Assert.Equal(new object[] { "BRO001", number, "Invoice", "BOLT" }, new[] { f.Get("A2"), f.Get("B2"), f.Get("C2"), f.Get("D2") });
                Assert.Equal(10d, Convert.ToDouble(f.Get("H2")));
            }
        }

        [Fact]
        public void SaveBatch_AnUnknownDocumentType_IsReportedAgainstItsRow()
        {
            using (var f = Sheet())
            {
                // "Proforma" is not a type the test expects to post.
                Document(f, 2, "Proforma", "ABB001", "WIDGET", 1, 10);

                f.Module<ExceleratorBase>().SaveBatch();

                Assert.Single(f.User.Faults);
                Assert.EndsWith(":1", f.User.Faults.Single());
                // No number was written back for the rejected row.
                Assert.Null(f.Get("B2"));
            }
        }
    }
}
