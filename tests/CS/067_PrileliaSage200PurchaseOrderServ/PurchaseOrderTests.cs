/*
 * Drives the purchase order and purchase return server APIs through containers that
 * OrderModule.Build creates with each module's bindings. Line, Order and Batch build DTO trees the
 * way a sheet is read: order rows and their lines get consecutive SourceId numbers, so each error
 * names its row. Post saves one order for SUP001 and returns its document number. ReadBack,
 * PrintOrders and the return module then use that number to check what was stored. Licence refusal
 * is checked for both modules through OrderLicence.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.PurchaseOrder;
using Prilelia.Sage200.PurchaseOrder.Server;
using Prilelia.Tests.OrderServers;
using Sage.Accounting.POP;
using Sage.Accounting.Reporting;
using Xunit;
using static Prilelia.Tests.OrderServers.OrderModule;

namespace Prilelia.Tests.PurchaseOrderServer
{
    // The purchase order and purchase return modules' server APIs as 035's factories join them
    // (PurchaseOrderStandardObjectBindings, PurchaseReturnsStandardObjectBindings).
    [Collection(Company)]
    public class PurchaseOrderTests
    {
        /// <summary>
        /// A returned line is built as a POReturnDetailDTO but handed back as the base detail type.
        /// Every line is placed in warehouse "Home".
        /// </summary>
        private static PurchaseOrderDetailDTO Line(string code, double quantity, decimal? price = null, bool returned = false)
        {
            var line = returned ? new POReturnDetailDTO() : new PurchaseOrderDetailDTO();
            line.Code = code; line.LineQuantity = quantity; line.UnitPrice = price; line.Warehouse = "Home";
            return line;
        }

        /// <summary>
        /// The requested delivery date is set a week after the document date. Lines are added in
        /// the order given, which fixes the Children indices that the tests read later.
        /// </summary>
        private static T Order<T>(T order, string account, params PurchaseOrderDetailDTO[] lines) where T : PurchaseOrderDTOBase
        {
            order.Account = account;
            order.DocumentDate = DateTime.Today;
            order.RequestDeliveryDate = DateTime.Today.AddDays(7);
            foreach (var line in lines) order.Children.AddChild(line);
            return order;
        }

        private static T Batch<T>(T batch, params PurchaseOrderDTOBase[] orders) where T : MainBusinessDTO
        {
            // Row numbers keep counting across orders. With two orders of one line each, the first
            // order is row 1 and its line row 2, and the second order is row 3 and its line row 4.
            var row = 1;
            foreach (var order in orders)
            {
                order.SourceId = row++;
                foreach (BusinessDTO line in order.Children) line.SourceId = row++;
                batch.Children.AddChild(order);
            }
            return batch;
        }

        private static string Post(IPurchaseOrderAPI api, params PurchaseOrderDetailDTO[] lines)
        {
            var saved = (PurchaseOrderBaseDTO)api.Save(Batch(new PurchaseOrderBaseDTO(), Order(new PurchaseOrderDTO(), "SUP001", lines)));
            // Errors joins the messages, so a failing assertion shows why the save was refused.
            Assert.True(saved.ErrorList.Count == 0, Errors(saved));
            // A batch of one order must come back with exactly one order, whose DocumentNo is the
            // number the API assigned.
            return saved.PurchaseOrderList.Single().DocumentNo;
        }

        private static PurchaseOrderDTOBase ReadBack(IPurchaseOrderAPI api, string number) =>
            (PurchaseOrderDTOBase)api.GetOrdersByDocumentNumbers(new List<string> { number }).Single();

        [Fact]
        public void SavedOrderIsDownloadedByNumberAndPrinted()
        {
            using (var container = Build(new PurchaseOrderStandardObjectBindings()))
            {
                var api = Api<IPurchaseOrderAPI>(container);

                // One requested delivery date that carries the line's whole quantity.
                var posted = Line("WIDGET", 10, 5.5m);
                posted.MultipleDeliveryDates.Add(new MultipleDatesDTO { DeliveryDate = DateTime.Today.AddDays(3), Quantity = 10 });
                var number = Post(api, posted);

                // Children[0] is the only line posted. Its net is quantity times price: 10 × 5.5 =
                // 55.
                var line = (PurchaseOrderDetailDTO)ReadBack(api, number).Children[0];
                Assert.Equal(new object[] { "WIDGET", 10d, 55m }, new object[] { line.Code, line.LineQuantity, line.LineNet });
                // PrintOrders reports whether the report ran. The file it wrote must contain the
                // document number.
                Assert.True(api.PrintOrders(new List<string> { number }, "POP Order.report"));
                Assert.Contains("DocumentNo=" + number, File.ReadAllText(Report.LastFile));
            }
        }

        [Fact]
        public void CalculatedPricesComeBackAndDeletedLineIsTakenOff()
        {
            using (var container = Build(new PurchaseOrderStandardObjectBindings()))
            {
                var api = Api<IPurchaseOrderAPI>(container);
                // A line with no code but a quantity is a free text line, priced as typed.
                var freeText = new PurchaseOrderDetailDTO { ItemDescription = "Fitting", LineQuantity = 2, UnitPrice = 30m, TaxCode = "Standard rated" };
                // Prices are calculated without saving. GADGET at 2 × 15 gives a net of 30 with
                // tax of 6, and the free text line at 2 × 30 gives 60 with tax of 12.
                var priced = (PurchaseOrderBaseDTO)api.CalculatePrices(Batch(new PurchaseOrderBaseDTO(), Order(new PurchaseOrderDTO(), "SUP001", Line("GADGET", 2, 15m), freeText)));
                Assert.True(priced.ErrorList.Count == 0, Errors(priced));
                var pricedLine = (PurchaseOrderDetailDTO)priced.PurchaseOrderList.Single().Children[0];
                // freeText is read from the object that was passed in, so this assertion relies on
                // CalculatePrices writing its results into that DTO. pricedLine comes from the
                // batch that was returned.
                Assert.Equal(new decimal?[] { 30m, 6m, 60m, 12m }, new[] { pricedLine.LineNet, pricedLine.LineTaxValue, freeText.LineNet, freeText.LineTaxValue });

                var number = Post(api, Line("WIDGET", 1, 5m), Line("BOLT", 100, 0.04m));
                var delete = new PurchaseOrderDTO { DocumentNo = number };
                // Only the document number and one line, marked deleted with LineNumber 1, are
                // sent. WIDGET was added first, so BOLT is what should remain.
                delete.Children.AddChild(new PurchaseOrderDetailDTO { LineNumber = 1, IsDeleted = true });
                api.DeleteOrderItems(delete);

                Assert.Equal(new[] { "BOLT" }, ReadBack(api, number).Children.Cast<PurchaseOrderDetailDTO>().Select(l => l.Code));
            }
        }

        [Fact]
        public void OrderDownloadedAsAReturnIsSavedAndPrinted()
        {
            string orderNumber;
            // The order is posted in one container, and that container is disposed before the
            // return module's container is built, so the two sets of bindings never share a scope.
            using (var container = Build(new PurchaseOrderStandardObjectBindings()))
                orderNumber = Post(Api<IPurchaseOrderAPI>(container), Line("GADGET", 3, 14m));

            using (var container = Build(new PurchaseReturnsStandardObjectBindings()))
            {
                var api = Api<IPurchaseReturnsAPI>(container);
                var downloaded = (POReturnDTO)api.GetPurchaseOrdersAsReturnsByDocumentNumbers(new PurchaseOrderDataServiceArgs(new List<string> { orderNumber }, false)).Single();
                // As a sheet without the delivery date columns gives it back.
                ((PurchaseOrderDetailDTO)downloaded.Children[0]).MultipleDeliveryDates.Clear();

                // The downloaded return is saved as it came, apart from the cleared dates. Its net
                // must stay 3 × 14 = 42.
                var saved = (POReturnBaseDTO)api.Save(Batch(new POReturnBaseDTO(), downloaded));

                Assert.True(saved.ErrorList.Count == 0, Errors(saved));
                var number = saved.PurchaseOrderList.Single().DocumentNo;
                var read = (PurchaseOrderDetailDTO)api.GetOrdersByDocumentNumbers(new List<string> { number }).Single().Children[0];
                Assert.Equal(new object[] { "GADGET", 42m }, new object[] { read.Code, read.LineNet });
                Assert.True(api.PrintOrders(new List<string> { number }, "POP Order.report"));
                Assert.Contains("DocumentNo=" + number, File.ReadAllText(Report.LastFile));
            }
        }

        [Fact]
        public void RowsWithoutASupplierOrWithAnUnknownOneFail()
        {
            using (var container = Build(new PurchaseOrderStandardObjectBindings()))
            {
                // The first order has no account and the second has an unknown one. Each order has
                // one line, so the orders sit on rows 1 and 3.
                var saved = Api<IPurchaseOrderAPI>(container).Save(Batch(new PurchaseOrderBaseDTO(),
                    Order(new PurchaseOrderDTO(), null, Line("WIDGET", 1)), Order(new PurchaseOrderDTO(), "NOSUCH", Line("WIDGET", 1))));

                // Each error carries the SourceId of its order row, not of the line. The row for
                // the second order is 3 because row 2 is the first order's line.
                Assert.Equal(new[] { "SupplierRequired:1", "InvalidSupplier:3" }, saved.ErrorList.Select(e => e.MessageId + ":" + e.SourceId));
            }
        }

        [Theory]
        [InlineData(false, "ES200PORSTPR")]
        [InlineData(true, "ES200PRTSTPR")]
        public void UnlicensedSaveIsRefused(bool returns, string productCode)
        {
            var licence = new OrderLicence { Summary = new LicenceDataDTO { IsLicenced = false } };
            // The cast to Autofac.Module gives both branches of the conditional the same type.
            using (var container = Build(returns ? (Autofac.Module)new PurchaseReturnsStandardObjectBindings() : new PurchaseOrderStandardObjectBindings(), licence))
            {
                var api = returns ? Api<IPurchaseReturnsAPI>(container) : Api<IPurchaseOrderAPI>(container);
                MainBusinessDTO batch = returns
                    ? (MainBusinessDTO)Batch(new POReturnBaseDTO(), Order(new POReturnDTO(), "SUP001", Line("WIDGET", 1, returned: true)))
                    : Batch(new PurchaseOrderBaseDTO(), Order(new PurchaseOrderDTO(), "SUP001", Line("WIDGET", 1)));

                var ex = Assert.Throws<LicenceException>(() => api.Save(batch));

                // The product code comes from InlineData: ES200PORSTPR for orders and ES200PRTSTPR
                // for returns.
                Assert.Equal(productCode + " Error: Product not licenced", ex.Message);
            }
        }
    }
}
