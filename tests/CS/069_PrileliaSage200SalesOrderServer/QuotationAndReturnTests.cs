/*
 * Tests the sales quotation and sales return server APIs. Each test instance starts the CRM
 * service in _crm from CrmData.json and disposes it through IDisposable. Quotations builds the
 * quotation container with a CrmServiceProvider that points at that service's URL. Quotes link to
 * a CRM opportunity through the OpportunityID custom value. A return is made from a sales order
 * saved in a separate container, and AsUser switches the logged-on user to check the rights for
 * browsing returns.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autofac;
using Prilelia.API.Types.Licence;
using Prilelia.CrmService.StandIn;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.SalesOrder;
using Prilelia.Sage200.SalesOrder.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Tests.Sage200Server;
using Sage.Accounting.Reporting;
using Sage.Accounting.SOP;
using Xunit;
using static Prilelia.Tests.OrderServers.OrderModule;

namespace Prilelia.Tests.OrderServers
{
    // The quotation and return modules' server APIs as 035's factories join them
    // (SalesQuotationStandardObjectBindings, ReturnStandardObjectBindings); quotations link CRM
    // opportunities through the CRM stand-in.
    [Collection(Company)]
    public class QuotationAndReturnTests : IDisposable
    {
        /// <summary>
        /// xUnit makes a new instance of the class for each test, so each test gets its own CRM
        /// service, which Dispose shuts down.
        /// </summary>
        private readonly CrmServiceStandIn _crm =
            new CrmServiceStandIn(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrmData.json"));

        public void Dispose() => _crm.Dispose();

        // The CRM settings the user keeps, handed to the CRM service the bindings register.
        private IContainer Quotations(OrderLicence licence = null) =>
            Build(new SalesQuotationStandardObjectBindings(), licence, b => b.Register(_ => new CrmServiceProvider
            {
                CrmSettings = new CrmSettingsStore { Settings = new CRMSettingsDTO { URL = _crm.ServiceUrl, UserName = "admin", Password = "crm" } }
            }).As<ICrmServiceProvider>());

        /// <summary>
        /// The quote has one WIDGET line of 2 at 11, so its net is 22. A null opportunity leaves
        /// CustomValues unset.
        /// </summary>
        private static QuotationDTO Quote(string account, int? opportunity)
        {
            var quote = Document(new QuotationDTO(), account, Item<QuotationItemDTO>("WIDGET", 2, 11m));
            if (opportunity.HasValue) quote.CustomValues = new Dictionary<string, object> { ["OpportunityID"] = opportunity.Value };
            return quote;
        }

        [Fact]
        public void QuotationLinkedToItsOpportunityIsListedByItAndPrinted()
        {
            using (var container = Quotations())
            {
                var api = Api<ISalesQuotationAPI>(container);

                // The provider is registered after the module bindings, so Autofac resolves it for
                // ICrmServiceProvider. Saving with opportunity 1001 must make the quote appear
                // when quotes are listed by that opportunity.
                var saved = (QuotationBaseDTO)api.Save(Batch(new QuotationBaseDTO(), Quote("ABB001", 1001)));

                Assert.True(saved.ErrorList.Count == 0, Errors(saved));
                var number = saved.QuotationsList.Single().DocumentNo;
                Assert.Contains(number, api.GetSalesQuotesByOpportunity(OrderStatusFetchEnum.All, 1001).Select(q => q.DocumentNo));
                Assert.True(api.PrintItems(new List<string> { number }, "SOP Order.report"));
                Assert.Contains("DocumentNo=" + number, File.ReadAllText(Report.LastFile));
            }
        }

        [Fact]
        public void OpportunityOfAnotherCustomerIsRefused()
        {
            using (var container = Quotations())
            {
                var api = Api<ISalesQuotationAPI>(container);

                // Opportunity 1003 is refused for ABB001.
                var saved = (QuotationBaseDTO)api.Save(Batch(new QuotationBaseDTO(), Quote("ABB001", 1003)));

                Assert.Equal(new[] { "InvalidOpportunityID" }, saved.ErrorList.Select(e => e.MessageId));
                // The quote comes back without a document number, so it was not saved.
                Assert.True(string.IsNullOrEmpty(saved.QuotationsList.Single().DocumentNo));
            }
        }

        [Fact]
        public void ConvertedQuotationBecomesAnOrderAndIsCompleted()
        {
            using (var container = Quotations())
            {
                var api = Api<ISalesQuotationAPI>(container);
                var quote = Quote("BRO001", null);
                // ConvertQuoteToOrder takes a single quote, not a batch, so the quote's SourceId
                // is set here directly.
                quote.SourceId = 1;

                var converted = (QuotationDTO)api.ConvertQuoteToOrder(quote);

                Assert.True(converted.ErrorList.Count == 0, Errors(converted));
                // The new order is found by the returned document number. Its total net is 2 × 11
                // = 22.
                var order = new SOPOrders().Single(o => o.DocumentNo == converted.DocumentNo);
                Assert.Equal("BRO001", order.Customer.Reference);
                Assert.Equal(22m, order.TotalNetValue);
                // The source quote is found through the order's SourceDocumentDbKey and must be
                // marked complete after the conversion.
                var source = new SOPQuotes().Single(q => q.SOPOrderReturn == order.SourceDocumentDbKey);
                Assert.True(source.IsComplete);
            }
        }

        [Fact]
        public void OrderDownloadedAsAReturnIsSavedAndPrinted()
        {
            string orderNumber;
            using (var container = Build(new SalesOrderStandardObjectBindings()))
            {
                // A unique AccountDocumentNo is used for each run. The order of 5 at 30 has a net
                // of 150.
                var order = Document(new SalesOrderDTO { AccountDocumentNo = Unique("RET") }, "ABB001", Item<SalesOrderItemDTO>("GADGET", 5, 30m));
                var saved = (SalesOrderBaseDTO)Api<ISalesOrderAPI>(container).Save(Batch(new SalesOrderBaseDTO(), order));
                Assert.True(saved.ErrorList.Count == 0, Errors(saved));
                orderNumber = saved.SalesOrderList.Single().DocumentNo;
            }

            using (var container = Build(new ReturnStandardObjectBindings()))
            {
                var api = Api<ISalesReturnsAPI>(container);
                var downloaded = (ReturnDTO)api.GetSalesOrderAsReturnsByDocumentNumbers(new OrderDataServiceArgs(new List<string> { orderNumber }, false)).Single();
                // The downloaded return keeps the number of the order it came from.
                Assert.Equal(orderNumber, downloaded.ReturnsSalesOrderNo);
                // Lowering the quantity from 5 to 2 at 30 gives a return net of 60 instead of the
                // order's 150.
                downloaded.ReturnItemList.Single().LineQuantity = 2;

                var saved = (ReturnBaseDTO)api.Save(Batch(new ReturnBaseDTO(), downloaded));

                Assert.True(saved.ErrorList.Count == 0, Errors(saved));
                // This reads from the DTO that was passed to Save, so it relies on Save writing
                // the calculated net back into it.
                Assert.Equal(60m, downloaded.ReturnItemList.Single().LineNet);
                var number = saved.ReturnsList.Single().DocumentNo;
                var read = (ReturnDTO)api.GetReturnsByDocumentNumbers(new OrderDataServiceArgs(new List<string> { number }, false)).Single();
                Assert.Equal(new[] { "GADGET:60" }, read.ReturnItemList.Select(l => l.Code + ":" + l.LineNet));
                Assert.True(api.PrintItems(new List<string> { number }, "SOP Order.report"));
                Assert.Contains("DocumentNo=" + number, File.ReadAllText(Report.LastFile));
            }
        }

        // A user with the sales return rights, and not the sales order list's, may browse returns.
        [Fact]
        public void ReturnsUserMayBrowseReturns()
        {
            // AsUser sets SAGE200_USER while the container is built and used, and clears it
            // afterwards even if the work throws. Browsing with an empty list of numbers must give
            // an empty result for this user.
            AsUser("RETURNS", new ReturnStandardObjectBindings(), container =>
                Assert.Empty(Api<ISalesReturnsAPI>(container).GetReturnsByDocumentNumbers(new OrderDataServiceArgs(new List<string>(), false))));
        }

        [Theory]
        [InlineData("quotations", "ES200SQTSTPR")]
        [InlineData("returns", "ES200SRTSTPR")]
        public void UnlicensedSaveIsRefused(string module, string productCode)
        {
            var licence = new OrderLicence { Summary = new LicenceDataDTO { IsLicenced = false } };
            var quotes = module == "quotations";
            // A quotations container also needs the CRM provider, so it goes through Quotations;
            // returns use Build directly.
            using (var container = quotes ? Quotations(licence) : Build(new ReturnStandardObjectBindings(), licence))
            {
                MainBusinessDTO batch = quotes
                    ? (MainBusinessDTO)Batch(new QuotationBaseDTO(), Quote("ABB001", null))
                    : Batch(new ReturnBaseDTO(), Document(new ReturnDTO(), "ABB001", Item<ReturnItemDTO>("WIDGET", 1)));
                // The cast to IBusinessAPI gives both branches one type, through which Save is
                // called.
                var api = quotes ? (Prilelia.API.Types.Interfaces.IBusinessAPI)Api<ISalesQuotationAPI>(container) : Api<ISalesReturnsAPI>(container);

                var ex = Assert.Throws<LicenceException>(() => api.Save(batch));

                // The product code comes from InlineData: ES200SQTSTPR for quotations and
                // ES200SRTSTPR for returns.
                Assert.Equal(productCode + " Error: Product not licenced", ex.Message);
            }
        }
    }
}
