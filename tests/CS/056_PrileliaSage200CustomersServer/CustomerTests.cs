/*
 * Exercises the customer server API through the save, amend, automatic reference, delete, print,
 * validation and licensing paths against the company the container connects to. Batches pass
 * through TraderModule.Rows, so their rows are numbered from 1. Download finds a saved customer by
 * reading every customer back through Downloads. Account references come from NewReference, so
 * each test works on accounts of its own. Tests of a failed or refused save download the reference
 * afterwards and expect null, which shows that nothing was stored.
 */
using System;
using System.IO;
using System.Linq;
using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Customers.Server;
using Prilelia.Sage200.Finance.Server.SystemKeys;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Types.SalesLedger;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Tests.Sage200Traders;
using Xunit;

namespace Prilelia.Tests.CustomersServer
{
    // The customers module as 035's Customers factory registers it (StandardObjectBindings), against
    // the stand-in's demo company.
    [Collection("Sage 200 company")]
    public class CustomerTests
    {
        /// <summary>
        /// A complete customer; pass null as the reference when the server is to generate one.
        /// </summary>
        private static CustomerDTO NewCustomer(string reference) => new CustomerDTO
        {
            AccountReference = reference, Name = "Harbour Goods Ltd", Currency = "GBP", Address1 = "9 Quay Street", PostCode = "NE9 1QS",
            Contact1 = new ContactDTO { FirstName = "Hana", LastName = "Hill", Email = "hana@harbour.example" }
        };

        private static CustomerBaseDTO Batch(params CustomerDTO[] customers)
        {
            var batch = new CustomerBaseDTO();
            foreach (var customer in customers) batch.CustomerList.Add(customer);
            return TraderModule.Rows(batch);
        }

        /// <summary>
        /// Reads every customer and returns the one with this reference, or null when none exists;
        /// SingleOrDefault throws if two share it.
        /// </summary>
        private static CustomerDTO Download(ICustomerAPI api, string reference) =>
            api.Downloads(new MasterDataServiceArgs()).Cast<CustomerDTO>().SingleOrDefault(c => c.AccountReference == reference);

        [Fact]
        public void ANewCustomerIsSavedAndAnAmendmentChangesIt()
        {
            using (var container = TraderModule.Build(new StandardObjectBindings()))
            {
                var api = container.Resolve<ICustomerAPI>();
                var reference = TraderModule.NewReference('H');

                var saved = (CustomerBaseDTO)api.Save(Batch(NewCustomer(reference)));

                Assert.Empty(saved.ErrorList);
                Assert.Equal(UpdateStatusEnum.Saved, saved.CustomerList[0].UpdateStatus);
                var downloaded = Download(api, reference);
                Assert.Equal("Harbour Goods Ltd", downloaded.Name);
                Assert.Equal("9 Quay Street", downloaded.Address1);
                Assert.Equal("hana@harbour.example", downloaded.Contact1.Email);

                // An amendment giving only the account and a new name; the checks below expect
                // Address1 to be kept, so fields left unset do not blank stored values.
                api.Save(Batch(new CustomerDTO { AccountReference = reference, Name = "Harbour Goods (North) Ltd" }));

                downloaded = Download(api, reference);
                Assert.Equal("Harbour Goods (North) Ltd", downloaded.Name);
                Assert.Equal("9 Quay Street", downloaded.Address1);
            }
        }

        [Fact]
        public void TheAccountReferenceIsGeneratedFromTheReferenceFormatInTheSystemKeys()
        {
            using (var container = TraderModule.Build(new StandardObjectBindings()))
            {
                // Three characters, the letter G and two hex digits of a fresh Guid, so the
                // generated reference is unlikely to match one from an earlier run.
                var prefix = TraderModule.NewReference('G').Substring(0, 3);
                // Two system keys are written before saving: the reference format built on the
                // prefix, and the last number used, 41.
                foreach (var setting in new[] { new[] { "CustomerAccountReferenceFormat", prefix + "-0" }, new[] { "CustomerLastUpdatedNumber", "41" } })
                {
                    // Reuses the key row if it exists, otherwise creates one, so repeated runs
                    // update a single row per key name.
                    var key = new PrileliaSystemKeys().Cast<PrileliaSystemKey>().FirstOrDefault(k => k.KeyName == setting[0]) ?? new PrileliaSystemKey { KeyName = setting[0] };
                    key.KeyValue = setting[1];
                    key.Update();
                }
                var api = container.Resolve<ICustomerAPI>();
                var batch = Batch(NewCustomer(null));
                // With AutoGenerateReference set, the server replaces the null reference using
                // those system keys.
                batch.AutoGenerateReference = true;

                var saved = (CustomerBaseDTO)api.Save(batch);

                Assert.Empty(saved.ErrorList);
                // The number after 41 is 42, written as five digits after the prefix: a prefix of
                // G3F gives G3F00042, eight characters.
                Assert.Equal(prefix + "00042", saved.CustomerList[0].AccountReference);
                Assert.Equal("Harbour Goods Ltd", Download(api, prefix + "00042").Name);
            }
        }

        [Fact]
        public void ACustomerIsDeletedAndAnUnknownAccountIsRefused()
        {
            using (var container = TraderModule.Build(new StandardObjectBindings()))
            {
                var api = container.Resolve<ICustomerAPI>();
                var reference = TraderModule.NewReference('D');
                api.Save(Batch(NewCustomer(reference)));

                // Delete takes a list of references; one result comes back for the one reference.
                var result = api.Delete(new[] { reference }.ToList());

                Assert.True(result.Single().IsDelete);
                Assert.Null(Download(api, reference));
                // Deleting the now-missing account throws a plain Exception naming the reference.
                var ex = Assert.Throws<Exception>(() => api.Delete(new[] { reference }.ToList()));
                Assert.Equal("Invalid account reference : " + reference, ex.Message);
            }
        }

        [Fact]
        public void PrintingACustomerWritesTheReportForItsAccount()
        {
            using (var container = TraderModule.Build(new StandardObjectBindings()))
            {
                var api = container.Resolve<ICustomerAPI>();

                // BRO001 is expected to exist in the company already, so no setup precedes the
                // print.
                Assert.True(api.PrintItems(new[] { "BRO001" }.ToList(), "Customer Details.report"));

                // Of the matching report files, the one whose name sorts last is read.
                var report = File.ReadAllText(Directory.GetFiles(Sage.Accounting.Reporting.Report.Folder, "*-Customer Details.report.txt").Max());
                // The report selects the account by its ledger primary key, so the expected value
                // is read from the customer record.
                var key = new Sage.Accounting.SalesLedger.Customers().Cast<Sage.Accounting.SalesLedger.Customer>().Single(c => c.Reference == "BRO001").PrimaryKey.Value;
                Assert.Contains("Report: Customer Details.report", report);
                Assert.Contains("Key_SLCustomerAccounts_SLCustomerAccountID = " + key, report);
                Assert.Contains("Reference=BRO001", report);
            }
        }

        // A failing row comes back with its own row number, and none of the batch is saved.
        [Fact]
        public void AFailingRowIsReportedAgainstItsRowAndNothingIsSaved()
        {
            using (var container = TraderModule.Build(new StandardObjectBindings()))
            {
                var api = container.Resolve<ICustomerAPI>();
                // Each case pairs an invalid customer with the message id its save should give.
                // They are a blank name, a ten-character reference longer than the eight
                // NewReference makes, an unknown price band, and an independent branch whose head
                // office does not exist.
                var cases = new[]
                {
                    (new CustomerDTO { AccountReference = TraderModule.NewReference('N'), Currency = "GBP" }, "CompanyValidator.BlankName"),
                    (new CustomerDTO { AccountReference = "TOOLONG001", Name = "Long Ltd", Currency = "GBP" }, "InvalidLengthString"),
                    (new CustomerDTO { AccountReference = TraderModule.NewReference('B'), Name = "Band Ltd", Currency = "GBP", PriceBand = "No Such Band" }, "DocumentValidator.InvalidPriceBand"),
                    (new CustomerDTO { AccountReference = TraderModule.NewReference('A'), Name = "Branch Ltd", Currency = "GBP", HeadOfficeStatus = "IndependentBranch", AssociatedHeadOffice = "NOHEAD" }, "Generic"),
                };
                foreach (var (bad, messageId) in cases)
                {
                    // A valid customer with a new reference goes first in each batch, so it is row
                    // 1 and the bad customer row 2.
                    var good = NewCustomer(TraderModule.NewReference('O'));

                    var result = (CustomerBaseDTO)api.Save(Batch(good, bad));

                    var error = Assert.Single(result.ErrorList);
                    Assert.Equal(messageId, error.MessageId);
                    Assert.Equal(2, Convert.ToInt32(error.SourceId));
                    // The valid row is not stored either: the failure of row 2 stops the whole
                    // batch.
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
                var api = container.Resolve<ICustomerAPI>();
                ((ILicencingAPI)api).IsExcelerator = true;
                var reference = TraderModule.NewReference('U');

                var ex = Assert.Throws<LicenceException>(() => api.Save(Batch(NewCustomer(reference))));

                Assert.Equal("ES200CUSSTPR Error: Product not licenced", ex.Message);
                // Every licence query asked only for this module's product code.
                Assert.Equal(new[] { "ES200CUSSTPR" }, licence.AskedFor.Distinct());
                // The refused customer was not created.
                Assert.Null(Download(api, reference));
            }
        }
    }
}
