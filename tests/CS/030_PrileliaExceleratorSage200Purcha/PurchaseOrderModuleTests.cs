/*
 * Tests the purchase order module against the live company through OrderSheet. Orders builds the
 * container from the module's server bindings plus client registrations, then names eleven ranges
 * over rows 2 to 5. Post fills the header on row 2 and one line per row, runs SaveBatch and
 * returns the document number written back to B2. Other tests use that number to download an order
 * or read it back. Faults come back through the User handler as "message id:position" strings.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.PurchaseOrder;
using Prilelia.Excelerator.Sage200.Services.PurchaseOrder;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.PurchaseOrder;
using Prilelia.Sage200.PurchaseOrder.Server;
using Prilelia.Tests.OrderClients;
using Xunit;
using PurchaseOrders = Prilelia.Excelerator.Sage200.PurchaseOrder.Excelerator;

namespace Prilelia.Tests.PurchaseOrderClient
{
    /// <summary>
    /// Each key in Defaults replaces that option's default value. The tests here leave Defaults
    /// empty, so the defined defaults stand.
    /// </summary>
    public class POOptions : PurchaseOrdersOptionsService
    {
        public readonly Dictionary<string, string> Defaults = new Dictionary<string, string>();
        protected override string ApplicationName => "Sage200PurchaseOrderTests";
        protected override Prilelia.Excelerator.Types.Configuration.OptionDefinitionList OptionDefinitions() => OrderSheet.WithDefaults(base.OptionDefinitions(), Defaults);
    }

    // The item prints are built on the layout and item pickers, which are windows.
    public class NoPrint : IItemPrint
    {
        /// <summary>
        /// Throws NotSupportedException, so any path that reaches a print ends the test with an
        /// exception.
        /// </summary>
        public void PrintItems() => throw new NotSupportedException();
    }

    // The purchase order module (030) as PurchaseOrderObjectBindings joins it, over its server
    // (067): the pick lists and print pickers are windows, so the download picker picks the numbers
    // a test gives. (The return module takes the window that picks orders for a return in its
    // constructor, so it cannot be built under Mono; 067's tests cover its server.)
    [Collection("Sage 200 company")]
    public class PurchaseOrderModuleTests
    {
        private static OrderSheet Orders()
        {
            var sheet = new OrderSheet(new PurchaseOrderStandardObjectBindings(), builder =>
            {
                // One options service per lifetime scope, which the metadata source below shares.
                builder.RegisterType<POOptions>().As<IOptionsConfigurationService>().InstancePerLifetimeScope();
                // SageVersion is read when the delegate runs, after OrderSheet has connected the
                // application.
                builder.Register<IExcelMetaDataSource>(c =>
                {
                    var app = c.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();
                    return new POExcelMetadataSource(c.Resolve<IOptionsConfigurationService>(), () => app.SageVersion);
                });
                builder.RegisterType<PurchaseOrderExceleratorService>().As<ExceleratorServicesBase>();
                // Registered as itself and as ExceleratorBase with InstancePerLifetimeScope, so
                // f.Module<ExceleratorBase>() and f.Module<PurchaseOrders>() return the same
                // object within one sheet.
                builder.Register(c => new PurchaseOrders(c.Resolve<IOrderExceleratorServiceAggregate>())).AsSelf().As<ExceleratorBase>().InstancePerLifetimeScope();
                // DocumentPicker is a single instance. The picker a test fills through
                // f.Module<DocumentPicker>() is therefore the one every IOrder resolution gets,
                // and it fetches with the API's GetMainEntityByDocumentNumbers.
                builder.Register(c => new DocumentPicker(c.Resolve<IPurchaseOrderAPI>().GetMainEntityByDocumentNumbers, c.Resolve<ISpreadsheetIOAPI>())).AsSelf().As<IOrder>().SingleInstance();
                builder.RegisterInstance(new NoPrint()).As<IItemPrint>();
            });
            Ranges(sheet, "PurchaseOrderDTO", "PurchaseOrderDetailDTO");
            return sheet;
        }

        /// <summary>
        /// Header and line fields share rows 2 to 5 in columns A to K.
        /// </summary>
        private static void Ranges(OrderSheet sheet, string header, string line)
        {
            sheet.AddRange(header + ".Account", "$A$2:$A$5");
            // Column B is formatted as text so the written-back document number reads back as a
            // string, which the cast in Post requires.
            sheet.AddRange(header + ".DocumentNo", "$B$2:$B$5", true);
            sheet.AddRange(header + ".AccountDocumentNo", "$C$2:$C$5");
            sheet.AddRange(line + ".Code", "$D$2:$D$5");
            sheet.AddRange(line + ".Warehouse", "$E$2:$E$5");
            sheet.AddRange(line + ".LineQuantity", "$F$2:$F$5");
            sheet.AddRange(line + ".UnitPrice", "$G$2:$G$5");
            sheet.AddRange(line + ".LineNet", "$H$2:$H$5");
            sheet.AddRange(line + ".LineTaxValue", "$I$2:$I$5");
            sheet.AddRange(line + ".LineNumber", "$J$2:$J$5");
            sheet.AddRange(header + ".UpdateStatus", "$K$2:$K$5");
        }

        /// <summary>
        /// Single throws unless exactly one order has the number.
        /// </summary>
        private static PurchaseOrderDTOBase ReadBack(OrderSheet f, string number) =>
            (PurchaseOrderDTOBase)f.Module<IPurchaseOrderAPI>().GetOrdersByDocumentNumbers(new List<string> { number }).Single();

        private static void Line(OrderSheet f, int row, string code, double quantity, double price)
        {
            // Every line uses warehouse "Home".
            f.Set("D" + row, code); f.Set("E" + row, "Home"); f.Set("F" + row, quantity); f.Set("G" + row, price);
        }

        // An order posted from the sheet, in Sage and on the sheet with its number.
        private static string Post(OrderSheet f, params (string Code, double Quantity, double Price)[] lines)
        {
            // The supplier is "SUP001". C2 gets a run-unique "SO…" reference so that each run's
            // order differs.
            f.Set("A2", "SUP001"); f.Set("C2", OrderSheet.Unique("SO"));
            // Line i goes to row i + 2, so at most four lines fit the named ranges.
            for (var i = 0; i < lines.Length; i++) Line(f, i + 2, lines[i].Code, lines[i].Quantity, lines[i].Price);
            f.Module<ExceleratorBase>().SaveBatch();
            Assert.Empty(f.User.Errors);
            // B2 is empty until SaveBatch writes the new order's number there.
            return (string)f.Get("B2");
        }

        [Fact]
        public void SaveBatch_PostsTheOrderAndWritesItsNumberBack()
        {
            using (var f = Orders())
            {
                // 10 × 5.5 gives a net of 55. The expected tax of 11 is a fifth of that.
                var number = Post(f, ("WIDGET", 10, 5.5));

                Assert.False(string.IsNullOrEmpty(number));
                // Cells are converted to double so the comparison does not depend on the type
                // Excel boxes the value as.
                Assert.Equal(new[] { 55d, 11d }, new[] { f.Get("H2"), f.Get("I2") }.Select(Convert.ToDouble));
                var line = (PurchaseOrderDetailDTO)ReadBack(f, number).Children[0];
                Assert.Equal(new object[] { "WIDGET", 10d, 55m }, new object[] { line.Code, line.LineQuantity, line.LineNet });
            }
        }

        [Fact]
        public void CalculateValues_WritesEachLinesNetTaxAndPriceToItsRow_AndSavesNothing()
        {
            using (var f = Orders())
            {
                // Only A2 holds a header, so the line on row 3 belongs to the same order as row 2.
                f.Set("A2", "SUP001"); Line(f, 2, "GADGET", 2, 15); Line(f, 3, "WIDGET", 4, 5.5);

                f.Module<PurchaseOrders>().CalculateValues();

                Assert.Empty(f.User.Errors);
                // GADGET is 2 × 15 = 30 with tax 6. WIDGET is 4 × 5.5 = 22 with tax 4.4.
                Assert.Equal(new[] { 30d, 6d, 22d, 4.4d }, new[] { f.Get("H2"), f.Get("I2"), f.Get("H3"), f.Get("I3") }.Select(Convert.ToDouble));
                // B2 stays empty, showing that no order was saved.
                Assert.Null(f.Get("B2"));
            }
        }

        [Fact]
        public void CalculateValues_WithAnUnknownItem_WritesNoValues()
        {
            using (var f = Orders())
            {
                f.Set("A2", "SUP001"); Line(f, 2, "GADGET", 2, 15); Line(f, 3, "NOSUCH", 1, 1);

                f.Module<PurchaseOrders>().CalculateValues();

                // Row 2 is valid, yet it gets no values: one bad line leaves the whole order
                // uncalculated.
                Assert.Null(f.Get("H2"));
                // The number after the colon is the position in the range, not the sheet row.
                // Sheet row 3 reports 2, just as row 2 reports 1 in the unknown-supplier test.
                Assert.Equal(new[] { "InvalidCode:2" }, f.User.Faults);
            }
        }

        [Fact]
        public void DownloadPurchaseOrder_PutsThePickedOrderOnTheSheet()
        {
            using (var f = Orders())
            {
                var number = Post(f, ("WIDGET", 3, 5), ("BOLT", 100, 0.04));
                // ClearAllRanges empties the named ranges, so the later asserts see only what the
                // download writes.
                f.Module<PurchaseOrders>().ClearAllRanges();
                Assert.Null(f.Get("D2"));
                f.Module<DocumentPicker>().Numbers.Add(number);

                f.Module<PurchaseOrders>().DownloadPurchaseOrder();

                Assert.Equal(new object[] { "SUP001", number, "WIDGET", "BOLT" }, new[] { f.Get("A2"), (string)f.Get("B2"), f.Get("D2"), f.Get("D3") });
                // Column J receives the saved line numbers, 1 and 2.
                Assert.Equal(new[] { 1d, 2d }, new[] { f.Get("J2"), f.Get("J3") }.Select(Convert.ToDouble));
            }
        }

        // The right-click menu on downloaded lines offers their deletion (by their line numbers);
        // on a line not yet saved it offers only the additional charges.
        [Fact]
        public void RightClickMenu_OffersLineDeletionOnlyForSavedLines()
        {
            using (var f = Orders())
            {
                var number = Post(f, ("WIDGET", 3, 5), ("BOLT", 100, 0.04));
                f.Module<DocumentPicker>().Numbers.Add(number);
                var module = f.Module<PurchaseOrders>();
                module.ClearAllRanges();
                module.DownloadPurchaseOrder();
                // The row 4 line is added after the download, so J4 has no line number.
                Line(f, 4, "GADGET", 1, 1);

                // The menu depends on the selected cell, so a cell is selected before each call.
                f.Sheet.Range["J3"].Select();
                var saved = module.RightClickMenuItems().Select(m => m.Caption);
                f.Sheet.Range["J4"].Select();
                var unsaved = module.RightClickMenuItems().Select(m => m.Caption);

                // The "&" marks each caption's menu access key.
                Assert.Equal(new[] { "&Delete item", "&Additional Charges" }, saved);
                Assert.Equal(new[] { "&Additional Charges" }, unsaved);
            }
        }

        [Fact]
        public void SaveBatch_AnUnknownSupplier_IsReportedAgainstItsRow_AndNothingIsSaved()
        {
            using (var f = Orders())
            {
                f.Set("A2", "NOSUCH"); Line(f, 2, "WIDGET", 1, 1);

                f.Module<ExceleratorBase>().SaveBatch();

                // No number is written back to B2, showing nothing was saved.
                Assert.Null(f.Get("B2"));
                Assert.Equal(new[] { "InvalidSupplier:1" }, f.User.Faults);
            }
        }
    }
}
