/*
 * Tests the sales allocation module against the company that the SageCompany collection names. The
 * helpers post a one-line invoice or create an empty customer through the Sage factories. Each
 * test then fills sheet cells, resolves the module from the sheet's container, and checks the
 * ledger, the cells and the user messages it leaves. References come from CashSheet.Unique because
 * Entry looks them up with Single, so a reference repeated from an earlier posting would throw.
 * Tests in the same xUnit collection run one after another.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.SalesLedgerAllocation;
using Prilelia.Excelerator.Sage200.Services.LedgerAllocation;
using Prilelia.Excelerator.Sage200.Services.SalesLedgerAllocation;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using Prilelia.Sage200.SalesLedgerAllocation.Server;
using Prilelia.Tests.Sage200Modules;
using Sage.Accounting.Common;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;
using Xunit;

namespace Prilelia.Tests.Sage200Cash
{
    [Collection(SageCompany.Name)]
    public class SalesAllocationModuleTests
    {
        // Posts an invoice of the amount (no tax) to the customer; answers its reference.
        internal static string PostInvoice(string account, decimal amount)
        {
            // Entry finds this invoice with Single, so the reference must not match any earlier
            // posting.
            var reference = CashSheet.Unique("SI");
            var invoice = SalesInvoiceInstrumentFactory.Factory.CreateNew();
            // Single throws if no customer has this reference or more than one does, so a mistyped
            // account fails here instead of posting to the wrong trader.
            invoice.Trader = new Customers().Single(c => c.Reference == account);
            invoice.InstrumentNo = reference;
            var line = (NominalAnalysisItem)invoice.NominalAnalysisItems.AddNew();
            // The single analysis line goes to nominal 4000 with an empty cost centre and
            // department.
            line.NominalSpecification = new NominalSpecification { Reference = "4000", CostCentre = "", Department = "" };
            line.Amount = amount;
            // Update posts the instrument; the reference is returned from the value set above, not
            // read back from the ledger.
            invoice.Update();
            return reference;
        }

        // A customer of its own, so that its account holds only what a test posts.
        internal static string NewCustomer()
        {
            var customer = CustomerFactory.Factory.CreateNew();
            customer.Reference = CashSheet.Unique("C");
            customer.Name = "Cash Test " + customer.Reference;
            customer.Update();
            return customer.Reference;
        }

        /// <summary>
        /// Single throws when no entry or several entries carry the reference, so a missing post
        /// shows up as an exception rather than as a wrong amount.
        /// </summary>
        internal static PostedSalesAccountEntry Entry(string reference) =>
            new PostedSalesAccountEntries().Cast<PostedSalesAccountEntry>().Single(e => e.InstrumentNo == reference);

        [Fact]
        public void SaveBatch_PostsTheReceiptAndAllocatesItToTheInvoice()
        {
            using (var f = SalesAllocationClient.Sheet())
            {
                var invoice = PostInvoice("BRO001", 100m);
                var receipt = CashSheet.Unique("RC");
                // Row 2 is one cash line: A is given 1200, B the customer, C the receipt reference
                // and D the amount 60; F names the invoice and H allocates 60 to it.
                f.Set("A2", "1200"); f.Set("B2", "BRO001"); f.Set("C2", receipt); f.Set("D2", 60d);
                f.Set("F2", invoice); f.Set("H2", 60d);

                f.Resolve<Prilelia.Excelerator.Sage200.SalesLedgerAllocation.Excelerator>().SaveBatch();

                Assert.Empty(f.User.Failures);
                Assert.Empty(f.User.Errors);
                // 100 invoiced less 60 allocated leaves 40 outstanding; the whole 60 receipt is
                // used, so none of it is outstanding.
                Assert.Equal(40m, Entry(invoice).DocumentOutstandingValue);
                Assert.Equal(0m, Entry(receipt).DocumentOutstandingValue);
                Assert.Equal("Cash Items Saved", f.User.Results.Single().Header);
                Assert.Equal(60d, f.Get("E2"));
            }
        }

        [Fact]
        public void Download_WritesTheCustomersRowAndTheInvoicesItOwes()
        {
            using (var f = SalesAllocationClient.Sheet())
            {
                f.AddRange("SalesAllocationDTO.Name", "$I$2:$I$6");
                f.AddRange("SalesAllocationDTO.AccountBalance", "$J$2:$J$6");
                f.AddRange("SalesAllocationDTO.ChequeCurrency", "$K$2:$K$6");
                var account = NewCustomer();
                var invoice = PostInvoice(account, 75m);
                // The module checks the sheet's ranges before it downloads.
                Assert.Empty(f.Resolve<Prilelia.Excelerator.Sage200.SalesLedgerAllocation.Excelerator>().ValidateRanges());
                var download = f.Resolve<ILedgerAllocationDownload>();
                var fields = new List<string> { "Reference", "Name", "AccountBalance", "CurrencySymbol" };
                // Values line up with fields by position; the balance is passed as the string
                // "75".
                var customer = new List<object> { account, "Cash Test", "75", "GBP" };

                download.Download(true, new List<object> { customer }, fields, 1);

                // The string "75" comes back as the double 75 in J2, and CurrencySymbol lands in
                // the ChequeCurrency range K2.
                Assert.Equal(new object[] { account, "Cash Test", 75d, "GBP" }, new[] { f.Get("B2"), f.Get("I2"), f.Get("J2"), f.Get("K2") });
                // Because the customer is new, the 75 invoice is its only item, so it goes to F2
                // with its outstanding 75 in G2.
                Assert.Equal(new object[] { invoice, 75d }, new[] { f.Get("F2"), f.Get("G2") });
            }
        }

        [Fact]
        public void AutoAllocate_SpreadsTheCashOverTheItemsInTurn()
        {
            using (var f = SalesAllocationClient.Sheet())
            {
                var first = PostInvoice("BRO001", 60m);
                var second = PostInvoice("BRO001", 50m);
                // An 80 receipt is set against two invoices of 60 and 50.
                f.Set("A2", "1200"); f.Set("B2", "BRO001"); f.Set("C2", "AUTO"); f.Set("D2", 80d);
                f.Set("F2", first); f.Set("G2", 60d);
                f.Set("F3", second); f.Set("G3", 50d);

                f.Resolve<Prilelia.Excelerator.Sage200.SalesLedgerAllocation.Excelerator>().AutoAllocate();

                // Allocation runs in row order: the first invoice takes 60 of the 80, leaving 20
                // for the second, which stays 30 short.
                Assert.Equal(new object[] { 60d, 20d }, new[] { f.Get("H2"), f.Get("H3") });
                // Exactly one question is asked before the cash is spread.
                Assert.Equal("Do you want to continue with Auto Allocation?", f.User.Asked.Single());
            }
        }

        [Fact]
        public void SaveBatch_ForAnUnknownCustomer_ReportsItsRowAndPostsNothing()
        {
            using (var f = SalesAllocationClient.Sheet())
            {
                var receipt = CashSheet.Unique("RC");
                // NOONE is not a customer reference, so the row must be rejected.
                f.Set("A2", "1200"); f.Set("B2", "NOONE"); f.Set("C2", receipt); f.Set("D2", 10d);

                f.Resolve<Prilelia.Excelerator.Sage200.SalesLedgerAllocation.Excelerator>().SaveBatch();

                // The bad row yields a single InvalidTrader error, no results header, and no
                // ledger entry carrying the receipt reference.
                Assert.Equal("InvalidTrader", f.User.Errors.Single().MessageId);
                Assert.Empty(f.User.Results);
                Assert.DoesNotContain(new PostedSalesAccountEntries().Cast<PostedSalesAccountEntry>(), e => e.InstrumentNo == receipt);
            }
        }
    }
}
