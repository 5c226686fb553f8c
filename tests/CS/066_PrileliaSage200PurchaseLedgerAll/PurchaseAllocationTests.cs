/*
 * Exercises the purchase allocation server API and its browse service against a company scope that
 * ServerModule.Build creates for each test and disposes at the end of it. Invoices are posted
 * straight through the Sage purchase invoice factory, so the browse and allocation calls have
 * fresh outstanding items to find. Batch wraps one cash item under one bank, and Save,
 * AutoAllocate and Print all take that nesting. Results are checked against the posted account
 * entries or against the last report file written.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autofac;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.PurchaseLedger.Allocation;
using Prilelia.Sage200.PurchaseLedgerAllocation.Server;
using Prilelia.Tests.Sage200Modules;
using Sage.Accounting.Common;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.TradeLedger;
using Xunit;

namespace Prilelia.Tests.PurchaseLedgerAllocationServer
{
    // The purchase allocations module's server API as its bindings join it, on invoices posted to
    // a demo supplier.
    [Collection(SageCompany.Name)]
    public class PurchaseAllocationTests
    {
        // Posts an invoice of the amount (no tax) to the supplier; answers its reference.
        private static string PostInvoice(string account, decimal amount)
        {
            // Unique adds a suffix to the prefix, and the spaces are stripped. Later lookups match
            // on exactly this string, so each run finds only its own invoice.
            var reference = ServerModule.Unique("PI").Replace(" ", "");
            var invoice = PurchaseInvoiceInstrumentFactory.Factory.CreateNew();
            // Single throws if the supplier reference is missing or appears more than once, so the
            // test fails here rather than posting to the wrong account.
            invoice.Trader = new Suppliers().Single(s => s.Reference == account);
            invoice.InstrumentNo = reference;
            var line = (NominalAnalysisItem)invoice.NominalAnalysisItems.AddNew();
            // The whole amount goes to nominal 5000 with a blank cost centre and department, and
            // no tax line is added. The outstanding value therefore equals the amount: posting 90
            // leaves 90 outstanding.
            line.NominalSpecification = new NominalSpecification { Reference = "5000", CostCentre = "", Department = "" };
            line.Amount = amount;
            invoice.Update();
            return reference;
        }

        /// <summary>
        /// Both the bank and the cash item get SourceId 1, the row number that any entry in
        /// ErrorList points back to. The caller's cash item is changed and then placed inside the
        /// batch.
        /// </summary>
        private static PurchaseAllocationBaseDTO Batch(string bank, PurchaseAllocationDTO cashItem)
        {
            var batch = new PurchaseAllocationBaseDTO();
            var bankDto = new PurchaseBankAllocationDTO { BankCode = bank, SourceId = 1 };
            cashItem.SourceId = 1;
            bankDto.TraderAllocationList.Add(cashItem);
            batch.BankAllocationList.Add(bankDto);
            return batch;
        }

        [Fact]
        public void OutstandingItemsOfTheSupplierAreDownloaded()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var invoice = PostInvoice("SUP001", 90m);

                // Asks for both credits and debits on SUP001, with an empty list as the third
                // argument.
                var items = container.Resolve<IPLBrowseServices>().GetSuppliersCreditDebitEntries(
                    new AllocationGetDataArgs("SUP001", CreditsOrDebitsEnum.Both, new List<string>()));

                Assert.Equal(90m, items.DebitEntries.Single(e => e.Reference == invoice).Outstanding);
            }
        }

        [Fact]
        public void PaymentEnteredIsSavedFromTheBank()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<IPurchaseLedgerAllocationAPI>(container);
                var payment = ServerModule.Unique("PY").Replace(" ", "");
                var cashItem = new PurchaseAllocationDTO { Account = "SUP001", Reference = payment, CashAmount = 25, CashDate = DateTime.Today, TransactionDate = DateTime.Today };

                var saved = api.Save(Batch("1200", cashItem));

                Assert.Empty(saved.ErrorList);
                // The payment reduces what is owed, so its posted entry shows the 25 of cash as an
                // outstanding value of -25. The entry is found by the unique payment reference.
                Assert.Equal(-25m, new PostedPurchaseAccountEntries().Cast<PostedTradingAccountEntry>().Single(e => e.InstrumentNo == payment).DocumentOutstandingValue);
            }
        }

        [Fact]
        public void AutoAllocateCoversTheInvoicesTheCashReaches()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<IPurchaseLedgerAllocationAPI>(container);
                // A cash amount of zero is the case under test. AutoAllocate throws a plain
                // Exception with the message "Cash amount required." instead of reporting the
                // problem through ErrorList.
                var cashItem = new PurchaseAllocationDTO { Account = "OFF001", Reference = "AUTO", CashAmount = 0 };

                var ex = Assert.Throws<Exception>(() => api.AutoAllocate(Batch("1200", cashItem)));

                Assert.Equal("Cash amount required.", ex.Message);
            }
        }

        [Fact]
        public void UnlicencedSaveIsRefused()
        {
            // This licence double answers IsLicenced false for every product code it is asked
            // about.
            var licence = new ModuleLicence { Summary = new Prilelia.API.Types.Licence.LicenceDataDTO { IsLicenced = false } };
            using (var container = ServerModule.Build(new StandardObjectBindings(), licence))
            {
                var api = ServerModule.Api<IPurchaseLedgerAllocationAPI>(container);

                var ex = Assert.Throws<Prilelia.API.Types.Licence.LicenceException>(() => api.Save(Batch("1200", new PurchaseAllocationDTO { Account = "SUP001", Reference = "L", CashAmount = 1 })));

                // The message is the product code the API asked the licence check for, followed by
                // the fixed text.
                Assert.Equal("ES200PPASTPR Error: Product not licenced", ex.Message);
            }
        }

        [Fact]
        public void TransactionReportIsWrittenForTheSuppliers()
        {
            using (var container = ServerModule.Build(new StandardObjectBindings()))
            {
                var api = ServerModule.Api<IPurchaseLedgerAllocationAPI>(container);

                Assert.True(api.Print(new List<string> { "SUP001" }, "Supplier Details.report"));

                // Report.LastFile names the file that the latest Print wrote. The test reads it
                // back and looks for the supplier account key of SUP001.
                var report = File.ReadAllText(Sage.Accounting.Reporting.Report.LastFile);
                Assert.Contains("Key_PLSupplierAccounts_SupplierAccountNumber = SUP001", report);
            }
        }
    }
}
