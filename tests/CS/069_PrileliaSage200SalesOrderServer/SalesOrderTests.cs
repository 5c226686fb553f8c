using System.Collections.Generic;
using System.IO;
using System.Linq;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.SalesOrder;
using Prilelia.Sage200.SalesOrder.Server;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.POP;
using Sage.Accounting.Reporting;
using Xunit;
using static Prilelia.Tests.OrderServers.OrderModule;

namespace Prilelia.Tests.OrderServers
{
    // The sales order module's server API as 035's factory joins it (SalesOrderStandardObjectBindings).
    [Collection(Company)]
    public class SalesOrderTests
    {
        private static SalesOrderBaseDTO Orders(params SalesOrderDTO[] orders) => Batch(new SalesOrderBaseDTO(), orders);

        private static SalesOrderDTO Order(string account, params OrderDetailBaseDTO[] lines) =>
            Document(new SalesOrderDTO { AccountDocumentNo = Unique("PO") }, account, lines);

        private static SalesOrderDTO ReadBack(ISalesOrderAPI api, string number) =>
            (SalesOrderDTO)api.GetSalesOrdersByDocumentNumbers(new OrderDataServiceArgs(new List<string> { number }, false)).Single();

        private static string Post(ISalesOrderAPI api, SalesOrderDTO order)
        {
            var saved = (SalesOrderBaseDTO)api.Save(Orders(order));
            Assert.True(saved.ErrorList.Count == 0, Errors(saved));
            return saved.SalesOrderList.Single().DocumentNo;
        }

        [Fact]
        public void SavedOrderWithAnAdditionalChargeTakesANumberAndIsReadBack()
        {
            using (var container = Build(new SalesOrderStandardObjectBindings()))
            {
                var api = Api<ISalesOrderAPI>(container);
                Assert.Contains("CARR", api.GetAdditionalCharges().Select(c => c.Code));
                var order = Order("ABB001", Item<SalesOrderItemDTO>("WIDGET", 3, 12.5m), new SalesOrderItemDTO { Code = "CARR", UnitPrice = 7m });

                var number = Post(api, order);

                var read = ReadBack(api, number);
                Assert.Equal("ABB001", read.Account);
                Assert.Equal(order.AccountDocumentNo, read.AccountDocumentNo);
                Assert.Equal(new[] { "WIDGET:37.5", "CARR:7" }, read.SalesOrderItemList.Select(l => l.Code + ":" + l.LineNet));
            }
        }

        // Each saved line comes back with the net and tax Sage worked out, for the sheet.
        [Fact]
        public void SavedOrderLinesComeBackWithTheirNetAndTax()
        {
            using (var container = Build(new SalesOrderStandardObjectBindings()))
            {
                var order = Order("ABB001", Item<SalesOrderItemDTO>("WIDGET", 3, 11m), Item<SalesOrderItemDTO>("BOLT", 10, 0.5m));

                Post(Api<ISalesOrderAPI>(container), order);

                Assert.Equal(new decimal?[] { 33m, 6.6m, 5m, 1m }, order.SalesOrderItemList.SelectMany(l => new[] { l.LineNet, l.LineTaxValue }));
            }
        }

        // A line given no price takes the item's price in the customer's price band, or in the
        // standard band where the item has none in it.
        [Fact]
        public void LinesWithoutAPriceArePricedFromTheCustomersBand()
        {
            using (var container = Build(new SalesOrderStandardObjectBindings()))
            {
                var customer = Sage.Accounting.SalesLedger.CustomerFactory.Factory.CreateNew();
                customer.Reference = Unique("T").Substring(0, 8);
                customer.Name = "Trade Buyer Ltd";
                customer.PriceBand = new Sage.Accounting.PriceBook.PriceBands().Cast<Sage.Accounting.PriceBook.PriceBand>().Single(b => b.Name == "Trade");
                customer.Update();
                var order = Order(customer.Reference, Item<SalesOrderItemDTO>("WIDGET", 2), Item<SalesOrderItemDTO>("GADGET", 1));

                Post(Api<ISalesOrderAPI>(container), order);

                Assert.Equal(new decimal?[] { 18m, 25m }, order.SalesOrderItemList.Select(l => l.LineNet));
            }
        }

        // An order over the customer's credit limit is put to the user as the save confirms it;
        // the answer, carried on the order into the next save as the client carries it, saves the
        // order on hold (No) or live (Yes).
        [Fact]
        public void OrdersOverTheCreditLimitAreSavedOnHoldOrLiveAsTheUserAnswers()
        {
            using (var container = Build(new SalesOrderStandardObjectBindings()))
            {
                var customer = Sage.Accounting.SalesLedger.CustomerFactory.Factory.CreateNew();
                customer.Reference = Unique("L").Substring(0, 8);
                customer.Name = "Limited Buyer Ltd";
                customer.CreditLimit = 50m;
                customer.Update();
                var api = Api<ISalesOrderAPI>(container);
                var held = Order(customer.Reference, Item<SalesOrderItemDTO>("WIDGET", 10, 10m));
                var live = Order(customer.Reference, Item<SalesOrderItemDTO>("WIDGET", 10, 10m));
                var batch = Orders(held, live);

                var asked = api.Save(batch).ErrorList.OfType<WarningMessageDTO>().ToList();
                Assert.Equal(new[] { "OverrideCreditLimitOnHold:1", "OverrideCreditLimitOnHold:3" }, asked.Select(w => w.MessageId + ":" + w.SourceId));
                Assert.All(asked, w => Assert.Contains(customer.Reference, w.Description));
                Assert.All(new[] { held, live }, o => Assert.True(string.IsNullOrEmpty(o.DocumentNo)));
                foreach (var (order, answer) in new[] { (held, "No"), (live, "Yes") })
                {
                    var warning = asked.Single(w => Equals(w.SourceId, order.SourceId));
                    warning.SelectedOption = warning.OptionList.Single(o => o.Id == answer);
                    order.IgnoreWarnings.Add(warning);
                }
                api.Save(batch);

                Assert.Equal(new[] { "Y", "N" }, new[] { held, live }.Select(o => ReadBack(api, o.DocumentNo).OnHold));
            }
        }

        [Fact]
        public void CalculatedPricesComeBackAndNothingIsSaved()
        {
            using (var container = Build(new SalesOrderStandardObjectBindings()))
            {
                var api = Api<ISalesOrderAPI>(container);
                var order = Order("ABB001", Item<SalesOrderItemDTO>("GADGET", 2, 20m));

                var priced = (SalesOrderBaseDTO)api.CalculatePrices(Orders(order));

                Assert.True(priced.ErrorList.Count == 0, Errors(priced));
                var line = priced.SalesOrderList.Single().SalesOrderItemList.Single();
                Assert.Equal(new decimal?[] { 40m, 8m, 48m }, new[] { line.LineNet, line.LineTaxValue, line.LineGross });
                Assert.DoesNotContain(new Sage.Accounting.SOP.SOPOrders(), o => o.CustomerDocumentNo == order.AccountDocumentNo);
            }
        }

        [Fact]
        public void DeletedLineIsTakenOffTheSavedOrder()
        {
            using (var container = Build(new SalesOrderStandardObjectBindings()))
            {
                var api = Api<ISalesOrderAPI>(container);
                var number = Post(api, Order("ABB001", Item<SalesOrderItemDTO>("WIDGET", 1), Item<SalesOrderItemDTO>("GADGET", 1)));

                var delete = new SalesOrderDTO { DocumentNo = number };
                delete.Children.AddChild(new SalesOrderItemDTO { LineNumber = 1, IsDeleted = true });
                api.DeleteOrderItems(delete);

                Assert.Equal(new[] { "GADGET" }, ReadBack(api, number).SalesOrderItemList.Select(l => l.Code));
            }
        }

        [Fact]
        public void SaveAndGeneratePORaisesAPurchaseOrderForTheBackToBackLine()
        {
            using (var container = Build(new SalesOrderStandardObjectBindings()))
            {
                var api = Api<ISalesOrderAPI>(container);
                var line = Item<SalesOrderItemDTO>("WIDGET", 4);
                line.Fulfilment = "BackToBack";
                var order = Order("ABB001", line);
                var before = new POPOrders().Count;

                Assert.True(api.SaveAndGeneratorPO(Orders(order)));

                var raised = new POPOrders().Skip(before).Single();
                Assert.Equal("SUP001", raised.Supplier.Reference);
                Assert.Equal(4m, raised.Lines.Cast<POPOrderReturnLine>().Single().LineQuantity);
            }
        }

        [Fact]
        public void PrintedOrderIsWrittenAsAReport()
        {
            using (var container = Build(new SalesOrderStandardObjectBindings()))
            {
                var api = Api<ISalesOrderAPI>(container);
                var number = Post(api, Order("BRO001", Item<SalesOrderItemDTO>("BOLT", 10)));

                Assert.True(api.PrintItems(new List<string> { number }, "SOP Order.report"));

                var report = File.ReadAllText(Report.LastFile);
                Assert.Contains("Report: SOP Order.report", report);
                Assert.Contains("DocumentNo=" + number, report);
            }
        }

        [Fact]
        public void RowsWithoutAnAccountOrWithAnUnknownAccountOrItemFailAndNothingIsSaved()
        {
            using (var container = Build(new SalesOrderStandardObjectBindings()))
            {
                var api = Api<ISalesOrderAPI>(container);
                var noAccount = Order(null, Item<SalesOrderItemDTO>("WIDGET", 1));
                var unknownAccount = Order("NOSUCH", Item<SalesOrderItemDTO>("WIDGET", 1));
                var unknownItem = Order("ABB001", Item<SalesOrderItemDTO>("NOSUCH", 1));

                var saved = (SalesOrderBaseDTO)api.Save(Orders(noAccount, unknownAccount, unknownItem));

                Assert.Equal(new[] { "CustomerRequired:1", "InvalidCustomer:3", "InvalidCode:6" },
                    saved.ErrorList.Select(e => e.MessageId + ":" + e.SourceId));
                Assert.All(saved.SalesOrderList, o => Assert.True(string.IsNullOrEmpty(o.DocumentNo)));
            }
        }

        // The full payment flag is read like the other Y/N fields of the sheet.
        [Fact]
        public void PaymentWithTheOrderIsFullWhenTheFlagIsALowercaseY()
        {
            using (var container = Build(new SalesOrderStandardObjectBindings()))
            {
                var api = Api<ISalesOrderAPI>(container);
                var order = Order("ABB001", Item<SalesOrderItemDTO>("WIDGET", 1, 10m));
                order.RecordPaymentWithOrder = "Y";
                order.PaymentMethod = "Cash";
                order.FullPayment = " y";

                Assert.Equal("Y", ReadBack(api, Post(api, order)).FullPayment);
            }
        }

        // An order further down the batch that fails as it is written (here a line sequence past
        // its order's lines) rolls the whole batch back, so the orders before it are not marked saved.
        [Fact]
        public void OrdersOfABatchRolledBackByALaterOrderAreNotMarkedSaved()
        {
            using (var container = Build(new SalesOrderStandardObjectBindings()))
            {
                var api = Api<ISalesOrderAPI>(container);
                var first = Order("ABB001", Item<SalesOrderItemDTO>("WIDGET", 1, 10m));
                var line = Item<SalesOrderItemDTO>("BOLT", 1, 1m);
                line.LineSequenceNumber = 2;
                var later = Order("ABB001", line);

                var ex = Record.Exception(() => api.Save(Orders(first, later)));

                Assert.DoesNotContain(new Sage.Accounting.SOP.SOPOrders(), o => o.CustomerDocumentNo == first.AccountDocumentNo);
                Assert.False(first.IsSaved, ex?.ToString());
            }
        }

        // An order matched by its external id is amended, so a user without the amend right
        // (RETURNS holds the sales return rights alone) is refused and the order stays as it was.
        [Fact]
        public void AnOrderMatchedByExternalIdIsNotAmendedWithoutTheAmendRight()
        {
            var sourceId = Unique("EXT");
            SalesOrderDTO Keyed(double quantity)
            {
                var order = Order("ABB001", Item<SalesOrderItemDTO>("WIDGET", quantity, 10m));
                order.ExternalIDFieldName = "SpareText1";
                order.SourceId = sourceId;
                order.CanOverWrite = true;
                return order;
            }
            string number;
            using (var container = Build(new SalesOrderStandardObjectBindings()))
                number = Post(Api<ISalesOrderAPI>(container), Keyed(1));

            AsUser("RETURNS", new SalesOrderStandardObjectBindings(), container =>
                Assert.Throws<Sage200AccessException>(() => Api<ISalesOrderAPI>(container).Save(Orders(Keyed(5)))));

            using (var container = Build(new SalesOrderStandardObjectBindings()))
                Assert.Equal(1, ReadBack(Api<ISalesOrderAPI>(container), number).SalesOrderItemList.Single().LineQuantity);
        }

        [Fact]
        public void UnlicensedSaveIsRefused()
        {
            var licence = new OrderLicence { Summary = new LicenceDataDTO { IsLicenced = false } };
            using (var container = Build(new SalesOrderStandardObjectBindings(), licence))
            {
                var api = Api<ISalesOrderAPI>(container);

                var ex = Assert.Throws<LicenceException>(() => api.Save(Orders(Order("ABB001", Item<SalesOrderItemDTO>("WIDGET", 1)))));

                Assert.Equal("ES200SORSTPR Error: Product not licenced", ex.Message);
            }
        }
    }
}
