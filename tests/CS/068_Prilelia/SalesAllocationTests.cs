/*
 * Tests the sales allocation server API and the sales browse service on invoices posted straight
 * through the Sage sales invoice factory to nominal 4000. Receipts are saved and found again as
 * posted entries. Cash is auto-allocated over listed invoices, unknown banks and customers fail
 * their row, an unlicensed save throws, and a statement report is written. PostInvoice and Entry
 * are internal, so other tests in the assembly can post invoices and find entries the same way.
 * Batch nests one cash item in one bank, both at SourceId 1.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autofac;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.SalesLedger.Allocation;
using Prilelia.Sage200.SalesLedgerAllocation.Server;
using Prilelia.Tests.Sage200Modules;
using Sage.Accounting.Common;
using Sage.Accounting.SystemManager;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;
using Xunit;

namespace Prilelia.Tests.SalesLedgerAllocationServer
{
    // The sales allocations module's server API as its bindings join it, on invoices posted to a
    // demo customer.
    [Collection(SageCompany.Name)]
    public class SalesAllocationTests
    {
        // Posts an invoice of the amount (no tax) to the customer; answers its reference.
        internal static string PostInvoice(string account, decimal amount)
        {
            // Spaces are stripped from the unique reference, because the entry lookups match on
            // exactly this string.
            var reference = ServerModule.Unique("SI").Replace(" ", "");
            var invoice = SalesInvoiceInstrumentFactory.Factory.CreateNew();
            invoice.Trader = new Customers().Single(c => c.Reference == account);
            invoice.InstrumentNo = reference;
            var line = (NominalAnalysisItem)invoice.NominalAnalysisItems.AddNew();
            // No tax line is added, so posting 75 leaves 75 outstanding on the invoice.
            line.NominalSpecification = new NominalSpecification { Reference = "4000", CostCentre = "", Department = "" };
            line.Amount = amount;
            invoice.Update();
            return reference;
        }

        /// <summary>
        /// Single throws if no posted entry, or more than one, has the reference, so a receipt that
        /// was never posted fails here.
        /// </summary>
        internal static PostedSalesAccountEntry Entry(string reference) =>
            new PostedSalesAccountEntries().Cast<PostedSalesAccountEntry>().Single(e => e.InstrumentNo == reference);

        /// <summary>
        /// The bank DTO holds the cash item, and the bank goes into the batch's
        /// TraderAllocationList. Both are SourceId 1, so every error points at row 1.
        /// </summary>
        private static SalesAllocationBaseDTO Batch(string bank, SalesAllocationDTO cashItem)
        {
            var batch = new SalesAllocationBaseDTO();
            var bankDto = new SalesBankAllocationDTO { BankCode = bank, SourceId = 1 };
            cashItem.SourceId = 1;
            bankDto.TraderAllocationList.Add(cashItem);
            batch.TraderAllocationList.Add(bankDto);
            return batch;
        }

        [Fact]
        public void OutstandingItemsOfTheCustomerAreDownloaded()
        {
            using (var container = ServerModule.Build(new SalesLedgerAllocationStandardObjectBindings()))
            {
                var invoice = PostInvoice("ABB001", 75m);

                var items = container.Resolve<ISLBrowseServices>().GetCustomersCreditDebitEntries(
                    new AllocationGetDataArgs("ABB001", CreditsOrDebitsEnum.Both, new List<string>()));

                // The answer also carries the account reference that was asked for.
                Assert.Equal("ABB001", items.AccountReference);
                Assert.Equal(75m, items.DebitEntries.Single(e => e.Reference == invoice).Outstanding);
            }
        }

        [Fact]
        public void CashEnteredIsSavedAsAReceiptOnTheAccount()
        {
            using (var container = ServerModule.Build(new SalesLedgerAllocationStandardObjectBindings()))
            {
                var api = ServerModule.Api<ISalesLedgerAllocationAPI>(container);
                var receipt = ServerModule.Unique("RC").Replace(" ", "");
                var cashItem = new SalesAllocationDTO { Account = "BRO001", Reference = receipt, CashAmount = 40, CashDate = DateTime.Today, TransactionDate = DateTime.Today };

                var saved = api.Save(Batch("1200", cashItem));

                Assert.Empty(saved.ErrorList);
                // The receipt of 40 reduces the customer's balance, so its entry shows -40
                // outstanding.
                Assert.Equal(-40m, Entry(receipt).DocumentOutstandingValue);
            }
        }

        [Fact]
        public void CashFromADollarCustomerWithoutAChequeCurrencyIsSaved()
        {
            using (var container = ServerModule.Build(new SalesLedgerAllocationStandardObjectBindings()))
            {
                // A new customer with a unique reference is created on each run. Single fails
                // unless the company has exactly one USD currency.
                var customer = CustomerFactory.Factory.CreateNew();
                customer.Reference = ServerModule.Unique("U").Replace(" ", "");
                customer.Name = "Dollar Buyer Inc";
                customer.Currency = new FinancialCurrencies().Single(c => c.CurrencyISOCode.Code == "USD");
                customer.Update();
                var receipt = ServerModule.Unique("RC").Replace(" ", "");
                // Both CashAmount 40 and TraderChequeValue 50.8 are given. The assertion shows
                // that the entry's outstanding value follows the 40, not the cheque value.
                var cashItem = new SalesAllocationDTO { Account = customer.Reference, Reference = receipt, CashAmount = 40, TraderChequeValue = 50.8m, CashDate = DateTime.Today, TransactionDate = DateTime.Today };

                var saved = ServerModule.Api<ISalesLedgerAllocationAPI>(container).Save(Batch("1200", cashItem));

                Assert.Empty(saved.ErrorList);
                Assert.Equal(-40m, Entry(receipt).DocumentOutstandingValue);
            }
        }

        [Fact]
        public void AutoAllocateSpreadsTheCashOverTheItemsInTurn()
        {
            using (var container = ServerModule.Build(new SalesLedgerAllocationStandardObjectBindings()))
            {
                var api = ServerModule.Api<ISalesLedgerAllocationAPI>(container);
                var first = PostInvoice("BRO001", 60m);
                var second = PostInvoice("BRO001", 50m);
                var cashItem = new SalesAllocationDTO { Account = "BRO001", Reference = "AUTO", CashAmount = 80 };
                // The details list the two invoices in the order they are to be covered, with
                // their outstanding amounts of 60 and 50.
                cashItem.SalesAllocationDetails.Add(new SalesAllocationDetailDTO { Reference = first, Outstanding = 60m });
                cashItem.SalesAllocationDetails.Add(new SalesAllocationDetailDTO { Reference = second, Outstanding = 50m });

                api.AutoAllocate(Batch("1200", cashItem));

                // The 80 of cash settles the first invoice in full (60) and puts the remaining 20
                // against the second. The amounts are written into the same detail DTOs that were
                // passed in.
                Assert.Equal(new decimal?[] { 60m, 20m }, cashItem.SalesAllocationDetails.Select(d => d.AllocateAmount));
            }
        }

        [Fact]
        public void CashForAnUnknownBankOrCustomerFailsItsRow()
        {
            using (var container = ServerModule.Build(new SalesLedgerAllocationStandardObjectBindings()))
            {
                var api = ServerModule.Api<ISalesLedgerAllocationAPI>(container);

                // Bank 9999 is unknown to the company and the customer is valid; the second call
                // uses a valid bank and an unknown customer. Each save should give exactly one
                // message.
                var unknownBank = api.Save(Batch("9999", new SalesAllocationDTO { Account = "BRO001", Reference = "R1", CashAmount = 10, TransactionDate = DateTime.Today }));
                var unknownCustomer = api.Save(Batch("1200", new SalesAllocationDTO { Account = "NOONE", Reference = "R2", CashAmount = 10, TransactionDate = DateTime.Today }));

                Assert.Equal(new[] { "InvalidBankCode" }, unknownBank.ErrorList.Select(e => e.MessageId));
                Assert.Equal(new[] { "InvalidTrader" }, unknownCustomer.ErrorList.Select(e => e.MessageId));
            }
        }

        [Fact]
        public void UnlicencedSaveIsRefused()
        {
            // Every product code this licence double is asked about comes back unlicensed.
            var licence = new ModuleLicence { Summary = new Prilelia.API.Types.Licence.LicenceDataDTO { IsLicenced = false } };
            using (var container = ServerModule.Build(new SalesLedgerAllocationStandardObjectBindings(), licence))
            {
                var api = ServerModule.Api<ISalesLedgerAllocationAPI>(container);

                var ex = Assert.Throws<Prilelia.API.Types.Licence.LicenceException>(() => api.Save(Batch("1200", new SalesAllocationDTO { Account = "BRO001", Reference = "L", CashAmount = 1 })));

                // The message is the product code that was asked for, followed by the fixed text.
                Assert.Equal("ES200SRASTPR Error: Product not licenced", ex.Message);
            }
        }

        [Fact]
        public void TransactionReportIsWrittenForTheCustomers()
        {
            using (var container = ServerModule.Build(new SalesLedgerAllocationStandardObjectBindings()))
            {
                var api = ServerModule.Api<ISalesLedgerAllocationAPI>(container);

                // Print reports whether the report ran for the listed customers.
                Assert.True(api.Print(new List<string> { "BRO001" }, "Statement.report"));

                // Report.LastFile names the file that the latest Print wrote. It must contain the
                // customer account key of BRO001.
                var report = File.ReadAllText(Sage.Accounting.Reporting.Report.LastFile);
                Assert.Contains("Key_SLCustomerAccounts_CustomerAccountNumber = BRO001", report);
            }
        }
    }
}
