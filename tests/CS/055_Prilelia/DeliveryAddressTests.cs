/*
 * Checks the customer delivery address server API against real ledger accounts. Each test creates
 * its own customer, saves a batch of addresses for it, and reads the addresses back through
 * GetCustomerDeliveryAddressDetails. The tests cover a successful save with one default, the
 * refusal of an unknown account or of two defaults, and the refusal of an unlicensed save. After
 * each refusal the test checks that the customer still has no addresses. Batches are numbered by
 * TraderModule.Rows before saving, so errors carry a row number.
 */
using System;
using System.Linq;
using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Licence;
using Prilelia.Sage200.CustomerDeliveryAddress.Server;
using Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Tests.Sage200Traders;
using Sage.Accounting.SalesLedger;
using Xunit;

namespace Prilelia.Tests.CustomerDeliveryAddressServer
{
    // The delivery addresses module as 035's CustomerDeliveryAddress factory registers it
    // (StandardObjectBindings), against the stand-in's demo company.
    [Collection("Sage 200 company")]
    public class DeliveryAddressTests
    {
        // A customer of its own for each test, so that runs repeat.
        private static string NewCustomer()
        {
            // Created directly through the ledger's factory and persisted by Update, so the
            // account exists before the API sees it.
            var customer = CustomerFactory.Factory.CreateNew();
            customer.Reference = TraderModule.NewReference('A');
            customer.Name = "Addressed Ltd";
            customer.Update();
            return customer.Reference;
        }

        private static CustomerDeliveryAddressBaseDTO Batch(string account, params CustomerDeliveryAddressItemDTO[] addresses)
        {
            // One customer per batch, whose addresses keep the order given here; the download is
            // expected to return them in that order.
            var customer = new CustomerDeliveryAddressDTO { AccountReference = account };
            foreach (var address in addresses) customer.CustomerDeliveryAddressItemList.Add(address);
            var batch = new CustomerDeliveryAddressBaseDTO();
            batch.CustomerDeliveryAddressList.Add(customer);
            return TraderModule.Rows(batch);
        }

        [Fact]
        public void AddressesAreSavedWithTheDefaultAndDownloaded()
        {
            using (var container = TraderModule.Build(new StandardObjectBindings()))
            {
                var api = container.Resolve<ICustomerDeliveryAddressAPI>();
                var account = NewCustomer();

                // Two addresses, only the second marked default; the first carries full locality
                // details and the second none.
                var saved = api.Save(Batch(account,
                    new CustomerDeliveryAddressItemDTO { Description = "Warehouse", AddressLine1 = "1 Dock Road", City = "Cork", County = "Munster", Country = "IE", DeliveryPostcode = "NE2 2DD", IsDefault = "N" },
                    new CustomerDeliveryAddressItemDTO { Description = "Shop", AddressLine1 = "5 Market Place", DeliveryPostcode = "NE3 3MP", IsDefault = "Y" }));

                Assert.Empty(saved.ErrorList);
                var downloaded = api.GetCustomerDeliveryAddressDetails(account);
                Assert.Equal(new[] { "Warehouse:1 Dock Road:N", "Shop:5 Market Place:Y" },
                    downloaded.CustomerDeliveryAddressItemList.Select(a => a.Description + ":" + a.AddressLine1 + ":" + a.IsDefault));
                var warehouse = downloaded.CustomerDeliveryAddressItemList[0];
                // The country given as IE is kept, while the shop address, saved without a
                // country, comes back as GB.
                Assert.Equal(new[] { "Cork", "Munster", "IE", "GB" }, new[] { warehouse.City, warehouse.County, warehouse.Country, downloaded.CustomerDeliveryAddressItemList[1].Country });
            }
        }

        [Fact]
        public void AnUnknownCustomerOrTwoDefaultsAreRefusedAndNothingIsSaved()
        {
            using (var container = TraderModule.Build(new StandardObjectBindings()))
            {
                var api = container.Resolve<ICustomerDeliveryAddressAPI>();
                var account = NewCustomer();

                // NOSUCH01 has no ledger account, so this save fails with InvalidAccount.
                var unknown = api.Save(Batch("NOSUCH01", new CustomerDeliveryAddressItemDTO { Description = "Depot" }));
                // Two addresses both flagged Y make this save fail with DuplicateDefault.
                var twoDefaults = api.Save(Batch(account,
                    new CustomerDeliveryAddressItemDTO { Description = "North", IsDefault = "Y" },
                    new CustomerDeliveryAddressItemDTO { Description = "South", IsDefault = "Y" }));

                Assert.Equal("CustomerDataValidator.InvalidAccount", Assert.Single(unknown.ErrorList).MessageId);
                Assert.Equal("DuplicateCheckValidator.DuplicateDefault", Assert.Single(twoDefaults.ErrorList).MessageId);
                // The error is reported against row 1, the first number Rows assigns.
                Assert.Equal(1, Convert.ToInt32(twoDefaults.ErrorList[0].SourceId));
                // Neither address of the failed batch was stored for the customer.
                Assert.Empty(api.GetCustomerDeliveryAddressDetails(account).CustomerDeliveryAddressItemList);
            }
        }

        [Fact]
        public void AnUnlicensedSaveIsRefused()
        {
            var licence = new TraderLicence { Licenced = false };
            using (var container = TraderModule.Build(new StandardObjectBindings(), licence))
            {
                // The resolved API also implements ILicencingAPI, and the test turns IsExcelerator
                // on before saving.
                var api = container.Resolve<ICustomerDeliveryAddressAPI>();
                ((ILicencingAPI)api).IsExcelerator = true;
                var account = NewCustomer();

                var ex = Assert.Throws<LicenceException>(() => api.Save(Batch(account, new CustomerDeliveryAddressItemDTO { Description = "Depot" })));

                // The message carries the module's product code, and the refused address was not
                // stored.
                Assert.Equal("ES200CDASTPR Error: Product not licenced", ex.Message);
                Assert.Empty(api.GetCustomerDeliveryAddressDetails(account).CustomerDeliveryAddressItemList);
            }
        }
    }
}
