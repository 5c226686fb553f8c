/*
 * Runs the cash book receipts and payments modules end to end: a sheet of named ranges is read and
 * calculated or posted, and the outcome is checked in the cells, in the messages gathered for the
 * user and in the accounting company's posted nominal entries. Two Autofac modules register each
 * side's client objects; each test pairs one of them with that side's server bindings in a
 * CashSheet, fills a row and calls CalculateValues or SaveBatch. A unique narrative on each
 * posting lets a test pick out its own entries among those of earlier runs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.CBReceipts;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Services.CB;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.CBReceipts.Server;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Tests.Sage200Modules;
using Sage.Accounting.NominalLedger;
using Xunit;

namespace Prilelia.Tests.Sage200Cash
{
    // The cash book receipts module's client objects as CBReceiptsObjectBindings (on
    // CBCommonObjectBindings) registers them, less its lookups and pickers (WPF windows that do
    // not load here).
    public class CashBookReceiptsClient : Module
    {
        /// <summary>
        /// Registered after the core bindings, so where those register the same services, the
        /// registrations here are the ones resolved. The module is registered as itself as well,
        /// which lets the tests resolve CBReceiptsExcelerator directly, and one instance is shared
        /// per lifetime scope.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterAggregateService<IS200ExceleratorBaseServiceAggregate>();
            builder.RegisterModule<Prilelia.Excelerator.ExceleratorObjectBindings>();
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterType<CashBookExceleratorService<CBReceiptBaseDTO>>().As<ExceleratorServicesBase>().PropertiesAutowired();
            builder.RegisterType<CBReceiptsExcelerator>().As<ExceleratorBase>().AsSelf().InstancePerLifetimeScope();
            builder.RegisterType<CBReceiptsStandardExcelMetaDataSource>().As<IExcelMetaDataSource>().OnActivated(v => { v.Instance.IsReceipt = true; });
            builder.RegisterType<CBReceiptOptionsProvider>().As<IOptionsConfigurationService>().InstancePerLifetimeScope();
            builder.RegisterType<CashNoPrint>().As<Prilelia.Excelerator.Sage200.Types.Interfaces.IItemPrint>();
        }
    }

    // The cash book payments module's client objects as CBPaymentsObjectBindings registers them,
    // less its lookups and pickers.
    public class CashBookPaymentsClient : Module
    {
        /// <summary>
        /// Mirrors the receipts module with the payments types; its metadata source gets IsReceipt
        /// set to false while it is being activated.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterAggregateService<IS200ExceleratorBaseServiceAggregate>();
            builder.RegisterModule<Prilelia.Excelerator.ExceleratorObjectBindings>();
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterType<CashBookExceleratorService<Prilelia.Sage200.Finance.Server.Types.CashBook.CBPayments.CBPaymentBaseDTO>>().As<ExceleratorServicesBase>().PropertiesAutowired();
            builder.RegisterType<CBPaymentOptionsProvider>().As<IOptionsConfigurationService>().InstancePerLifetimeScope();
            builder.RegisterType<CBPaymentsExcelerator>().As<ExceleratorBase>().AsSelf().InstancePerLifetimeScope();
            builder.RegisterType<CBPaymentsExcelMetaDataSource>().As<IExcelMetaDataSource>().OnActivating(v => { v.Instance.IsReceipt = false; });
            builder.RegisterType<CashNoPrint>().As<Prilelia.Excelerator.Sage200.Types.Interfaces.IItemPrint>();
        }
    }

    [Collection(SageCompany.Name)]
    public class CashBookModuleTests
    {
        // A receipts sheet: each receipt's bank, date, narrative and cheque amount in A to D, its
        // lines' nominal account, goods, tax code, tax and gross in E to I, on rows 2 to 5.
        private static CashSheet Sheet()
        {
            var f = new CashSheet(new CashBookReceiptsClient(), new CBReceiptsStandardObjectBindings());
            f.AddRange("CBReceiptDTO.BankReference", "$A$2:$A$5");
            f.AddRange("CBReceiptDTO.TransactionDate", "$B$2:$B$5");
            f.AddRange("CBReceiptDTO.Narrative", "$C$2:$C$5");
            f.AddRange("CBReceiptDTO.ChequeAmount", "$D$2:$D$5");
            // The line's nominal account is reached through its NominalAccountDTO, so the range
            // name carries the whole property path.
            f.AddRange("CBReceiptDetailDTO.NominalAccountDTO.AccountReference", "$E$2:$E$5");
            f.AddRange("CBReceiptDetailDTO.GoodsAmount", "$F$2:$F$5");
            f.AddRange("CBReceiptDetailDTO.TaxCode", "$G$2:$G$5");
            f.AddRange("CBReceiptDetailDTO.TaxAmount", "$H$2:$H$5");
            f.AddRange("CBReceiptDetailDTO.GrossAmount", "$I$2:$I$5");
            return f;
        }

        private static CBReceiptsExcelerator Module(CashSheet f) => f.Resolve<CBReceiptsExcelerator>();

        [Fact]
        public void CalculateValues_WritesEachLinesTaxAndGrossAndTheChequeAmount()
        {
            using (var f = Sheet())
            {
                // One receipt on row 2 with two lines; row 3 has no bank, so its line joins that
                // receipt. The asserted figures imply 20% standard and 5% reduced: 80 gives tax 16
                // and gross 96, 40 gives tax 2 and gross 42, and the cheque amount is 96 + 42 =
                // 138.
                f.Set("A2", "1200"); f.Set("B2", DateTime.Today); f.Set("C2", "Calc");
                f.Set("E2", "4000"); f.Set("F2", 80d); f.Set("G2", "Standard rated");
                f.Set("E3", "4010"); f.Set("F3", 40d); f.Set("G3", "Reduced rate");

                Module(f).CalculateValues();

                Assert.Equal(new object[] { 16d, 96d, 2d, 42d }, new[] { f.Get("H2"), f.Get("I2"), f.Get("H3"), f.Get("I3") });
                Assert.Equal(138d, f.Get("D2"));
                Assert.Equal("Values calculated!", f.User.Alerts.Last());
            }
        }

        [Fact]
        public void SaveBatch_PostsTheReceiptToTheBankGoodsAndTax()
        {
            using (var f = Sheet())
            {
                // Unique, so that this run's bank entry can be told apart from those of earlier
                // runs.
                var narrative = CashSheet.Unique("Takings");
                f.Set("A2", "1200"); f.Set("B2", DateTime.Today); f.Set("C2", narrative);
                f.Set("E2", "4000"); f.Set("F2", 100d); f.Set("G2", "Standard rated");

                Module(f).SaveBatch();

                Assert.Empty(f.User.Errors);
                var receipt = f.User.Results.Single();
                // The header embeds the first string of the single result entry.
                Assert.Equal("Single Receipt " + ((IList<string>)receipt.ResultsList.Single())[0] + " saved.", receipt.Header);
                // The bank entry is found by account and narrative, and its URN gathers every
                // entry of the same posting. Goods of 100 at 20% put 120 on the bank, -100 on
                // goods and -20 on tax.
                var urn = new PostedNominalAccountEntries().Single(e => e.AccountNumber == "1200" && e.Narrative == narrative).URN;
                // Formatted with 0.## so 120.00 reads as 120, and sorted so that the order the
                // entries come back in does not matter.
                Assert.Equal(new[] { "1200:120", "2200:-20", "4000:-100" },
                    new PostedNominalAccountEntries().Where(e => e.URN == urn).Select(e => e.AccountNumber + ":" + e.GoodsValueInBaseCurrency.ToString("0.##")).OrderBy(s => s));
                // The save also writes the computed tax and gross back onto the row.
                Assert.Equal(new object[] { 20d, 120d }, new[] { f.Get("H2"), f.Get("I2") });
            }
        }

        [Fact]
        public void SaveBatch_ToAnUnknownBank_ReportsItsRowAndPostsNothing()
        {
            using (var f = Sheet())
            {
                var narrative = CashSheet.Unique("Nowhere");
                f.Set("A2", "9999"); f.Set("B2", DateTime.Today); f.Set("C2", narrative);
                f.Set("E2", "4000"); f.Set("F2", 10d); f.Set("G2", "Standard rated");

                Module(f).SaveBatch();

                // The error names the bank, no result is given, and no entry carries this run's
                // narrative, so nothing of the receipt was posted.
                Assert.Equal("The bank account 9999 does not exist.", f.User.Errors.Single().Description);
                Assert.Empty(f.User.Results);
                Assert.DoesNotContain(new PostedNominalAccountEntries(), e => e.Narrative == narrative);
            }
        }

        [Fact]
        public void PaymentsSaveBatch_PostsThePaymentFromTheBank()
        {
            // A payments sheet whose ranges are named inline, with no tax columns. Y in the
            // IsNonVatable column and a gross of 300 give just two entries: the bank at -300 and
            // nominal 5000 at +300, the signs the other way round from a receipt.
            using (var f = new CashSheet(new CashBookPaymentsClient(), new CBPaymentsStandardObjectBindings()))
            {
                f.AddRange("CBPaymentDTO.BankReference", "$A$2:$A$5");
                f.AddRange("CBPaymentDTO.TransactionDate", "$B$2:$B$5");
                f.AddRange("CBPaymentDTO.Narrative", "$C$2:$C$5");
                f.AddRange("CBPaymentDTO.IsNonVatable", "$D$2:$D$5");
                f.AddRange("CBPaymentDetailDTO.NominalAccountDTO.AccountReference", "$E$2:$E$5");
                f.AddRange("CBPaymentDetailDTO.GrossAmount", "$F$2:$F$5");
                var narrative = CashSheet.Unique("Rent");
                f.Set("A2", "1200"); f.Set("B2", DateTime.Today); f.Set("C2", narrative); f.Set("D2", "Y");
                f.Set("E2", "5000"); f.Set("F2", 300d);

                f.Resolve<CBPaymentsExcelerator>().SaveBatch();

                Assert.Empty(f.User.Errors);
                Assert.StartsWith("Single Payment ", f.User.Results.Single().Header);
                var urn = new PostedNominalAccountEntries().Single(e => e.AccountNumber == "1200" && e.Narrative == narrative).URN;
                Assert.Equal(new[] { "1200:-300", "5000:300" },
                    new PostedNominalAccountEntries().Where(e => e.URN == urn).Select(e => e.AccountNumber + ":" + e.GoodsValueInBaseCurrency.ToString("0.##")).OrderBy(x => x));
            }
        }
    }
}
