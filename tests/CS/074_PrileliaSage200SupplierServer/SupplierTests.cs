/*
 * Exercises the supplier API through containers built by TraderModule. The tests cover saving and
 * amending suppliers, deleting one, printing a supplier report, refusing a batch with a bad row,
 * and refusing an unlicensed save. References come from TraderModule.NewReference. Download reads
 * suppliers and filters them by reference, returning null when the reference is absent; that null
 * is how a refused save is shown to have written nothing.
 */
using System;
using System.IO;
using System.Linq;
using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Supplier.Server;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Tests.Sage200Traders;
using Xunit;

namespace Prilelia.Tests.SupplierServer
{
    // The suppliers module as 035's Suppliers factory and the printing program register it
    // (StandardObjectBindings), against the stand-in's demo company.
    [Collection("Sage 200 company")]
    public class SupplierTests
    {
        /// <summary>
        /// Enough fields to save. The sort code is sent with dashes, and the first test expects it
        /// back as 401122.
        /// </summary>
        private static SupplierDTO NewSupplier(string reference) => new SupplierDTO
        {
            AccountReference = reference, Name = "Northern Timber Ltd", Currency = "GBP", Address1 = "2 Mill Lane", PostCode = "DH1 2ML",
            SortCode = "40-11-22", AccountNumber = "12345678"
        };

        private static SupplierBaseDTO Batch(params SupplierDTO[] suppliers)
        {
            var batch = new SupplierBaseDTO();
            foreach (var supplier in suppliers) batch.SupplierList.Add(supplier);
            return TraderModule.Rows(batch);
        }

        /// <summary>
        /// The empty arguments fetch suppliers in general, and the match by reference is made
        /// afterwards. SingleOrDefault gives null when there is no match.
        /// </summary>
        private static SupplierDTO Download(ISupplierAPI api, string reference) =>
            api.GetSupplierDetail(new MasterDataServiceArgs()).SingleOrDefault(s => s.AccountReference == reference);

        [Fact]
        public void ANewSupplierIsSavedAndAnAmendmentChangesIt()
        {
            using (var container = TraderModule.Build(new StandardObjectBindings()))
            {
                var api = container.Resolve<ISupplierAPI>();
                var reference = TraderModule.NewReference('S');

                var saved = (SupplierBaseDTO)api.Save(Batch(NewSupplier(reference)));

                Assert.Empty(saved.ErrorList);
                // UpdateStatus on the returned row records that the supplier was saved, not merely
                // left without errors.
                Assert.Equal(UpdateStatusEnum.Saved, saved.SupplierList[0].UpdateStatus);
                var downloaded = Download(api, reference);
                Assert.Equal("Northern Timber Ltd", downloaded.Name);
                Assert.Equal("2 Mill Lane", downloaded.Address1);
                Assert.Equal("401122", downloaded.SortCode);

                // The amendment carries only the reference and a new name, and the test checks
                // only the name.
                api.Save(Batch(new SupplierDTO { AccountReference = reference, Name = "Northern Timber Group" }));

                Assert.Equal("Northern Timber Group", Download(api, reference).Name);
            }
        }

        [Fact]
        public void ASupplierIsDeleted()
        {
            using (var container = TraderModule.Build(new StandardObjectBindings()))
            {
                var api = container.Resolve<ISupplierAPI>();
                var reference = TraderModule.NewReference('D');
                api.Save(Batch(NewSupplier(reference)));

                // One reference in gives one result out, with IsDelete true once the supplier has
                // gone.
                var result = api.Delete(new[] { reference }.ToList());

                Assert.True(result.Single().IsDelete);
                Assert.Null(Download(api, reference));
            }
        }

        [Fact]
        public void PrintingASupplierWritesTheReportForItsAccount()
        {
            using (var container = TraderModule.Build(new StandardObjectBindings()))
            {
                var api = container.Resolve<ISupplierAPI>();

                Assert.True(api.PrintItems(new[] { "OFF001" }.ToList(), "Supplier Details.report"));

                // The report is taken as the matching file with the greatest name in sort order.
                // The key expected in its criterion is the supplier's primary key, read from the
                // accounting objects rather than from the API.
                var report = File.ReadAllText(Directory.GetFiles(Sage.Accounting.Reporting.Report.Folder, "*-Supplier Details.report.txt").Max());
                var key = new Sage.Accounting.PurchaseLedger.Suppliers().Cast<Sage.Accounting.PurchaseLedger.Supplier>().Single(s => s.Reference == "OFF001").PrimaryKey.Value;
                Assert.Contains("Key_PLSupplierAccounts_PLSupplierAccountID = " + key, report);
                Assert.Contains("Reference=OFF001", report);
            }
        }

        // A failing row comes back with its own row number, and none of the batch is saved.
        [Fact]
        public void AFailingRowIsReportedAgainstItsRowAndNothingIsSaved()
        {
            using (var container = TraderModule.Build(new StandardObjectBindings()))
            {
                var api = container.Resolve<ISupplierAPI>();
                var cases = new[]
                {
                    (new SupplierDTO { AccountReference = TraderModule.NewReference('N'), Currency = "GBP" }, "CompanyValidator.BlankName"),
                    (new SupplierDTO { AccountReference = TraderModule.NewReference('C'), Name = "Sorted Ltd", Currency = "GBP", SortCode = "4011" }, "InvalidSortCodeLength"),
                    (new SupplierDTO { AccountReference = TraderModule.NewReference('P'), Name = "Grouped Ltd", Currency = "GBP", PaymentGroup = 99 }, "InvalidPaymentGroup"),
                };
                // Each case puts a valid new supplier on row 1 and the bad one on row 2. Exactly
                // one error must come back, against row 2, and the valid supplier must not be
                // saved either.
                foreach (var (bad, messageId) in cases)
                {
                    var good = NewSupplier(TraderModule.NewReference('O'));

                    var result = (SupplierBaseDTO)api.Save(Batch(good, bad));

                    var error = Assert.Single(result.ErrorList);
                    Assert.Equal(messageId, error.MessageId);
                    Assert.Equal(2, Convert.ToInt32(error.SourceId));
                    Assert.False(string.IsNullOrEmpty(error.Description));
                    Assert.Null(Download(api, good.AccountReference));
                }
            }
        }

        [Fact]
        public void AnUnlicensedSaveIsRefused()
        {
            var licence = new TraderLicence { Licenced = false };
            using (var container = TraderModule.Build(new StandardObjectBindings(), licence))
            {
                // IsExcelerator is set by hand, as StockModule.Api does for the stock tests,
                // because the API is resolved straight from the container.
                var api = container.Resolve<ISupplierAPI>();
                ((ILicencingAPI)api).IsExcelerator = true;
                var reference = TraderModule.NewReference('U');

                var ex = Assert.Throws<LicenceException>(() => api.Save(Batch(NewSupplier(reference))));

                Assert.Equal("ES200SUPSTPR Error: Product not licenced", ex.Message);
                Assert.Null(Download(api, reference));
            }
        }
    }
}
