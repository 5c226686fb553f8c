/*
 * Drives the cash book receipts and payments server API from start to finish. Each test builds a
 * container from a module's bindings, resolves ICBReceiptsAPI, saves or calculates a batch, and
 * then checks the nominal entries posted under the URN written back to the DTO. Helpers build
 * receipts from line tuples and number the batch's rows, so that errors can be matched by
 * SourceId. The tests cover tax postings, a cheque reference with braces, price calculation
 * without posting, a non-VAT payment, per-row validation errors, the licence refusal and the cash
 * book report. xUnit runs the tests of one collection one after another, so they never post to the
 * shared company at the same time.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autofac;
using Prilelia.Sage200.CBReceipts.Server;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBPayments;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Finance.Types.CashBook;
using Prilelia.Tests.Sage200Modules;
using Sage.Accounting.NominalLedger;
using Xunit;

namespace Prilelia.Tests.CBReceiptsServer
{
    // The cash book receipts and payments modules' server API as their bindings join them,
    // against the demo company's current account.
    [Collection(SageCompany.Name)]
    public class CashBookTests
    {
        /// <summary>
        /// Numbers every detail line in turn across the whole batch and gives each receipt the
        /// number of its first line. Receipts with two lines and then one line get SourceIds 1 and
        /// 3, and their lines get 1, 2 and 3. With one line each, receipts are numbered 1, 2, 3, as
        /// the validation test relies on.
        /// </summary>
        private static CBReceiptBaseDTO Receipts(params CBReceiptDTO[] receipts)
        {
            var batch = new CBReceiptBaseDTO();
            var row = 1;
            foreach (var receipt in receipts)
            {
                receipt.SourceId = row;
                foreach (var line in receipt.CBReceiptDetailList) line.SourceId = row++;
                batch.CBReceiptList.Add(receipt);
            }
            return batch;
        }

        /// <summary>
        /// Each tuple becomes one detail line; either goods or gross may be null, and the line's
        /// nominal account is set by reference only.
        /// </summary>
        private static CBReceiptDTO Receipt(string bank, string narrative, params (string nominal, decimal? goods, string taxCode, decimal? gross)[] lines)
        {
            var receipt = new CBReceiptDTO { BankReference = bank, Narrative = narrative, TransactionDate = DateTime.Today };
            foreach (var (nominal, goods, taxCode, gross) in lines)
            {
                var line = new CBReceiptDetailDTO { GoodsAmount = goods, TaxCode = taxCode, GrossAmount = gross };
                line.NominalAccountDTO.AccountReference = nominal;
                receipt.CBReceiptDetailList.Add(line);
            }
            return receipt;
        }

        // The entries posted under a URN, by account: goods and tax to their accounts, the gross
        // to the bank.
        private static string[] Posted(long urn) =>
            new PostedNominalAccountEntries().Where(e => e.URN == urn)
                .Select(e => e.AccountNumber + ":" + e.GoodsValueInBaseCurrency.ToString("0.##")).OrderBy(s => s).ToArray();

        [Fact]
        public void ReceiptWithTaxPostsTheBankGoodsAndTax()
        {
            using (var container = ServerModule.Build(new CBReceiptsStandardObjectBindings()))
            {
                var api = ServerModule.Api<ICBReceiptsAPI>(container);
                // 100 of goods at Standard rated and 50 at Zero rated.
                var receipt = Receipt("1200", ServerModule.Unique("Takings"), ("4000", 100m, "Standard rated", null), ("4010", 50m, "Zero rated", null));

                // Save writes back into the DTOs passed in, so ChequeNo and URN are read from
                // receipt itself, not from the returned batch.
                var saved = (CBReceiptBaseDTO)api.Save(Receipts(receipt));

                Assert.Empty(saved.ErrorList);
                Assert.False(string.IsNullOrEmpty(receipt.ChequeNo));
                // Sorted account:value strings with credits negative; tax of 20 on the
                // standard-rated 100 and none on the zero-rated 50 leave the bank with 100 + 50 +
                // 20 = 170.
                Assert.Equal(new[] { "1200:170", "2200:-20", "4000:-100", "4010:-50" }, Posted(receipt.URN.Value));
            }
        }

        // The cheque reference goes into the progress text, which is not a format string.
        [Fact]
        public void ReceiptWithBracesInItsChequeReferenceIsPosted()
        {
            using (var container = ServerModule.Build(new CBReceiptsStandardObjectBindings()))
            {
                var api = ServerModule.Api<ICBReceiptsAPI>(container);
                var receipt = Receipt("1200", ServerModule.Unique("Braces"), ("4000", 100m, "Standard rated", null));
                // The posting is then checked as for any receipt: 100 goods plus 20 tax gives 120
                // to the bank.
                receipt.ChequeNo = "CHQ{7}";

                var saved = (CBReceiptBaseDTO)api.Save(Receipts(receipt));

                Assert.Empty(saved.ErrorList);
                Assert.Equal(new[] { "1200:120", "2200:-20", "4000:-100" }, Posted(receipt.URN.Value));
            }
        }

        [Fact]
        public void CalculateValuesFillsTheLinesAndTheCheque()
        {
            using (var container = ServerModule.Build(new CBReceiptsStandardObjectBindings()))
            {
                var api = ServerModule.Api<ICBReceiptsAPI>(container);
                // The first line gives goods only and the second gross only, so CalculatePrices
                // must add tax to one and take it out of the other.
                var receipt = Receipt("1200", "Calc", ("4000", 80m, "Standard rated", null), ("4010", null, "Reduced rate", 42m));

                var result = (CBReceiptBaseDTO)api.CalculatePrices(Receipts(receipt));

                Assert.Empty(result.ErrorList);
                // Standard rated on 80 adds 16 for 96; Reduced rate taken out of the 42 gross
                // leaves 40 goods and 2 tax.
                Assert.Equal(new[] { "80:16:96", "40:2:42" }, receipt.CBReceiptDetailList.Select(l => l.GoodsAmount + ":" + l.TaxAmount + ":" + l.GrossAmount));
                // Header totals are the line sums: 80 + 40 = 120 goods, 16 + 2 = 18 tax, 96 + 42 =
                // 138 cheque amount.
                Assert.Equal(new decimal?[] { 120m, 18m, 138m }, new[] { receipt.GoodsAmount, receipt.TaxAmount, receipt.ChequeAmount });
                // Calculating prices posts nothing, so no URN is assigned.
                Assert.Null(receipt.URN);
            }
        }

        [Fact]
        public void PaymentWithoutTaxPostsFromTheBank()
        {
            // The payments bindings answer to the same ICBReceiptsAPI interface, and their Save
            // returns a payment batch.
            using (var container = ServerModule.Build(new CBPaymentsStandardObjectBindings()))
            {
                var api = ServerModule.Api<ICBReceiptsAPI>(container);
                // Built by hand because Receipts takes receipts only; the payment and its line
                // both carry SourceId 1, as that helper would number them. IsNonVatable lets the
                // line give a gross with no tax code.
                var payment = new CBPaymentDTO { BankReference = "1200", Narrative = ServerModule.Unique("Rent"), TransactionDate = DateTime.Today, IsNonVatable = true, SourceId = 1 };
                var line = new CBPaymentDetailDTO { GrossAmount = 300m, SourceId = 1 };
                line.NominalAccountDTO.AccountReference = "7100";
                line.NominalAccountDTO.CostCentre = "AD";
                line.NominalAccountDTO.Department = "01";
                payment.CBPaymentDetailList.Add(line);
                var batch = new CBPaymentBaseDTO();
                batch.CBPaymentList.Add(payment);

                var saved = (CBPaymentBaseDTO)api.Save(batch);

                Assert.Empty(saved.ErrorList);
                // Signs are the reverse of a receipt's: the bank is credited 300 and the expense
                // account debited 300, with no tax entry.
                Assert.Equal(new[] { "1200:-300", "7100:300" }, Posted(payment.URN.Value));
            }
        }

        [Fact]
        public void UnknownBankAccountAndNegativeChequeFailTheirRows()
        {
            using (var container = ServerModule.Build(new CBReceiptsStandardObjectBindings()))
            {
                var api = ServerModule.Api<ICBReceiptsAPI>(container);
                // Three receipts of one line each, numbered 1, 2, 3, each failing a different
                // check.
                var unknownBank = Receipt("9999", "X", ("4000", 10m, "Standard rated", null));
                var negative = Receipt("1200", "Y", ("4000", 10m, "Standard rated", null));
                negative.ChequeAmount = -12m;
                // An account reference the ledger does not hold; non-VAT, so only the gross is
                // given.
                var unknownAccount = Receipt("1200", "Z", ("8888", null, null, 5m));
                unknownAccount.IsNonVatable = true;

                var saved = (CBReceiptBaseDTO)api.Save(Receipts(unknownBank, negative, unknownAccount));

                // Each error carries its receipt's row number; the three spaces after 8888 belong
                // to the expected message.
                Assert.Equal(new[]
                {
                    "1 The bank account 9999 does not exist.",
                    "2 The cheque amount -12 must not be negative.",
                    "3 The nominal account 8888   does not exist."
                }, saved.ErrorList.Select(e => e.SourceId + " " + e.Description));
                // None of the failing receipts gets a URN.
                Assert.All(saved.CBReceiptList, r => Assert.Null(r.URN));
            }
        }

        [Fact]
        public void UnlicencedSaveIsRefused()
        {
            // The licence summary reports the product as unlicensed, so Save throws a
            // LicenceException carrying the product code.
            var licence = new ModuleLicence { Summary = new Prilelia.API.Types.Licence.LicenceDataDTO { IsLicenced = false } };
            using (var container = ServerModule.Build(new CBReceiptsStandardObjectBindings(), licence))
            {
                var api = ServerModule.Api<ICBReceiptsAPI>(container);

                var ex = Assert.Throws<Prilelia.API.Types.Licence.LicenceException>(() => api.Save(Receipts(Receipt("1200", "L", ("4000", 10m, null, null)))));

                Assert.Equal("ES200CBRSTPR Error: Product not licenced", ex.Message);
            }
        }

        [Fact]
        public void CashBookReportIsWrittenForTheBanks()
        {
            using (var container = ServerModule.Build(new CBReceiptsStandardObjectBindings()))
            {
                var api = ServerModule.Api<ICBReceiptsAPI>(container);

                // PrintCashBook returns true once the report is written; Report.LastFile names
                // that file, whose text holds the selection criteria checked below.
                Assert.True(api.PrintCashBook(new List<string> { "1200" }, "NL Transactions.report"));

                var report = File.ReadAllText(Sage.Accounting.Reporting.Report.LastFile);
                Assert.Contains("ACCOUNT_CODE = 1200", report);
                Assert.Contains("TRAN_TYPE = Receipt", report);
            }
        }
    }
}
