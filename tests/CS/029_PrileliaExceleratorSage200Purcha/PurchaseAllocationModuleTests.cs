/*
 * Tests the purchase ledger payments and allocation module against the live company.
 * PurchaseAllocationClient registers the module's client objects, and Sheet joins them with the
 * standard server bindings in a CashSheet and names the ranges the module reads. Each test creates
 * a supplier and invoice with run-unique references before driving the module. Download fills the
 * supplier and item rows from a browse selection. SaveBatch reads the rows, then either posts and
 * allocates the payment or reports a failure through the CashUser handler. The unique references
 * let assertions pick out this run's posted entries.
 */
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.PurchaseLedgerAllocation;
using Prilelia.Excelerator.Sage200.Services.LedgerAllocation;
using Prilelia.Excelerator.Sage200.Services.PurchaseLedgerAllocation;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.PurchaseLedgerAllocation.Server;
using Prilelia.Tests.Sage200Modules;
using Sage.Accounting.Common;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.TradeLedger;
using Xunit;

namespace Prilelia.Tests.Sage200Cash
{
    // The PL payments and allocation module's client objects as its ObjectBindings registers them,
    // less its lookups and pickers (WPF windows that do not load here).
    public class PurchaseAllocationClient : Module
    {
        /// <summary>
        /// Autofac resolves a service to its last registration, so these registrations take
        /// precedence over any registration of the same service made inside the shared bindings
        /// module registered above.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterAggregateService<IS200ExceleratorBaseServiceAggregate>();
            builder.RegisterModule<Prilelia.Excelerator.ExceleratorObjectBindings>();
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            // The download below resolves this service as ExceleratorServicesBase.
            builder.RegisterType<PurchaseLedgerAllocationExceleratorService>().As<ExceleratorServicesBase>();
            // The range validator takes the purchase sheet's three DTO types: bank, supplier row
            // and item row. These match the three range-name prefixes used in Sheet.
            builder.Register<RangeStatusValidator>((c, _) => new LedgerAllocationRangeStatusValidator<PurchaseBankAllocationDTO, PurchaseAllocationDTO, PurchaseAllocationDetailDTO>(
                c.Resolve<ISpreadsheetIO>(), c.Resolve<IReadonlyRangeGroupStatusCache>(), c.Resolve<IExcelMetaDataCache>()));
            // The third constructor argument is null. The download test calls
            // ILedgerAllocationDownload itself rather than going through the module. Because the
            // registration is InstancePerLifetimeScope, ExceleratorBase and the concrete type
            // resolve to one object per container.
            builder.Register(c => new Prilelia.Excelerator.Sage200.PurchaseLedgerAllocation.Excelerator(c.Resolve<IS200ExceleratorBaseServiceAggregate>(), c.Resolve<ILedgerAllocationDownload>(), null))
                .As<ExceleratorBase>().AsSelf().InstancePerLifetimeScope();
            builder.RegisterType<PurchaseLedgerAllocationOptionsService>().As<IOptionsConfigurationService>().InstancePerLifetimeScope();
            // The delegate reads SageVersion each time it is called rather than when the source is
            // built. By then the CashSheet constructor has already connected the application.
            builder.Register<IExcelMetaDataSource>((ctx, p) =>
            {
                var sageApp = ctx.Resolve<ISageApplication>();
                return new PurchaseLedgerAllocationExcelMetadataSource(ctx.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
            });
            builder.Register<ILedgerAllocationDownload>((c, _) => new PurchaseLedgerAllocationDownload(c.Resolve<IExceleratorServicesBaseParams>(), c.Resolve<ExceleratorServicesBase>(),
                c.Resolve<IPLBrowseServices>(), c.Resolve<Prilelia.DTO.Base.IProductState>()));
            // CashNoPrint's PrintItems does nothing, so a print request returns without opening
            // anything.
            builder.RegisterType<CashNoPrint>().As<Prilelia.Excelerator.Sage200.Types.Interfaces.IItemPrint>();
        }
    }

    /// <summary>
    /// xUnit runs the tests of one collection one after another, so these tests never write to the
    /// shared company at the same time.
    /// </summary>
    [Collection(SageCompany.Name)]
    public class PurchaseAllocationModuleTests
    {
        /// <summary>
        /// The reference is "S" plus eight hex characters, and the name is "Cash Test " followed by
        /// that reference. Update saves the supplier so that PostInvoice can find it.
        /// </summary>
        private static string NewSupplier()
        {
            var supplier = SupplierFactory.Factory.CreateNew();
            supplier.Reference = CashSheet.Unique("S");
            supplier.Name = "Cash Test " + supplier.Reference;
            supplier.Update();
            return supplier.Reference;
        }

        // Posts an invoice of the amount (no tax) to the supplier; answers its reference.
        private static string PostInvoice(string account, decimal amount)
        {
            var reference = CashSheet.Unique("PI");
            var invoice = PurchaseInvoiceInstrumentFactory.Factory.CreateNew();
            // Single throws unless exactly one supplier has the reference; the unique reference
            // ensures there is one.
            invoice.Trader = new Suppliers().Single(s => s.Reference == account);
            invoice.InstrumentNo = reference;
            // One nominal line to account "5000" with blank cost centre and department. The
            // invoice's outstanding value is therefore the line amount, 90 in these tests.
            var line = (NominalAnalysisItem)invoice.NominalAnalysisItems.AddNew();
            line.NominalSpecification = new NominalSpecification { Reference = "5000", CostCentre = "", Department = "" };
            line.Amount = amount;
            invoice.Update();
            return reference;
        }

        /// <summary>
        /// Single throws if the reference was posted no times or more than once, so a lookup also
        /// checks that there is exactly one posting.
        /// </summary>
        private static PostedTradingAccountEntry Entry(string reference) =>
            new PostedPurchaseAccountEntries().Cast<PostedTradingAccountEntry>().Single(e => e.InstrumentNo == reference);

        // A payments sheet: the bank in A, the supplier's row (account, name, payment reference,
        // amount) in B to E, and the items it goes to (reference, outstanding, amount to
        // allocate, VAT adjustment expected) in F to I, on rows 2 to 6.
        private static CashSheet Sheet()
        {
            var f = new CashSheet(new PurchaseAllocationClient(), new StandardObjectBindings());
            f.AddRange("PurchaseBankAllocationDTO.BankCode", "$A$2:$A$6");
            f.AddRange("PurchaseAllocationDTO.Account", "$B$2:$B$6");
            f.AddRange("PurchaseAllocationDTO.Name", "$C$2:$C$6");
            f.AddRange("PurchaseAllocationDTO.Reference", "$D$2:$D$6");
            f.AddRange("PurchaseAllocationDTO.CashAmount", "$E$2:$E$6");
            f.AddRange("PurchaseAllocationDetailDTO.Reference", "$F$2:$F$6");
            f.AddRange("PurchaseAllocationDetailDTO.Outstanding", "$G$2:$G$6");
            f.AddRange("PurchaseAllocationDetailDTO.AllocateAmount", "$H$2:$H$6");
            f.AddRange("PurchaseAllocationDetailDTO.IsVATAdjustmentDocumentExpected", "$I$2:$I$6");
            return f;
        }

        [Fact]
        public void Download_WritesTheSuppliersRowAndTheInvoicesOwedToIt()
        {
            using (var f = Sheet())
            {
                var account = NewSupplier();
                var invoice = PostInvoice(account, 90m);
                Assert.Empty(f.Resolve<Prilelia.Excelerator.Sage200.PurchaseLedgerAllocation.Excelerator>().ValidateRanges());

                // The selection is one browse row whose values line up with the column names
                // "Reference" and "Name".
                f.Resolve<ILedgerAllocationDownload>().Download(true, new List<object> { new List<object> { account, "Cash Test" } }, new List<string> { "Reference", "Name" }, 1);

                // C2 holds "Cash Test", the name passed in the selection, not the stored "Cash
                // Test S…" name.
                Assert.Equal(new object[] { account, "Cash Test" }, new[] { f.Get("B2"), f.Get("C2") });
                // Excel returns numbers as double, hence 90d for the outstanding value in G2.
                Assert.Equal(new object[] { invoice, 90d, "N" }, new[] { f.Get("F2"), f.Get("G2"), f.Get("I2") });
            }
        }

        [Fact]
        public void SaveBatch_PostsThePaymentAndAllocatesItToTheInvoice()
        {
            using (var f = Sheet())
            {
                var account = NewSupplier();
                var invoice = PostInvoice(account, 90m);
                var payment = CashSheet.Unique("PY");
                // A payment of 60 from bank "1200" goes against a 90 invoice, on the same sheet
                // row.
                f.Set("A2", "1200"); f.Set("B2", account); f.Set("D2", payment); f.Set("E2", 60d);
                f.Set("F2", invoice); f.Set("H2", 60d);

                f.Resolve<Prilelia.Excelerator.Sage200.PurchaseLedgerAllocation.Excelerator>().SaveBatch();

                Assert.Empty(f.User.Errors);
                // The invoice's 90 less the 60 allocated leaves 30 outstanding. The payment is
                // fully allocated, so it leaves 0.
                Assert.Equal(new[] { 30m, 0m }, new[] { Entry(invoice).DocumentOutstandingValue, Entry(payment).DocumentOutstandingValue });
                // The single results entry is a string list. Its elements after the first are the
                // account and the payment reference; the first element is not checked.
                Assert.Equal(new[] { account, payment }, ((List<string>)f.User.Results.Single().ResultsList.Single()).Skip(1));
            }
        }

        [Fact]
        public void SaveBatch_ForAnUnknownSupplier_ReportsItsRowAndPostsNothing()
        {
            using (var f = Sheet())
            {
                var payment = CashSheet.Unique("PY");
                // "NOONE" is never created as a supplier.
                f.Set("A2", "1200"); f.Set("B2", "NOONE"); f.Set("D2", payment); f.Set("E2", 10d);

                f.Resolve<Prilelia.Excelerator.Sage200.PurchaseLedgerAllocation.Excelerator>().SaveBatch();

                Assert.Equal("InvalidTrader", f.User.Errors.Single().MessageId);
                Assert.Empty(f.User.Results);
                // No entry with the payment's reference exists, so the failed row posted nothing.
                Assert.DoesNotContain(new PostedPurchaseAccountEntries().Cast<PostedTradingAccountEntry>(), e => e.InstrumentNo == payment);
            }
        }
    }
}
