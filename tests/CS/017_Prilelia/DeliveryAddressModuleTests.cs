/*
 * Drives the customer delivery addresses module against the accounting company through sheets of
 * named ranges. DeliveryAddressObjects registers the module's client objects and this test object
 * as the warning handler; Sheet builds a ModuleSheet from them and the address server's bindings
 * and names the columns. Each test makes its own customer, fills rows, runs SaveBatch, Download or
 * PrintItems, and checks the stored addresses through ICustomerDeliveryAddressAPI or the messages
 * gathered for the user. One test then opens a sales order sheet and picks the saved address onto
 * an order row through the delivery address browse.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autofac;
using Autofac.Events;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.SOP;
using Prilelia.Excelerator.Sage200.CustomerDeliveryAddress;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Services.CustomerDeliveryAddress;
using Prilelia.Excelerator.Sage200.Services.SalesOrder;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Types.DAO;
using Prilelia.Tests.Sage200Traders;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.SOP;
using Xunit;
using DeliveryAddresses = Prilelia.Excelerator.Sage200.CustomerDeliveryAddress.Excelerator;

namespace Prilelia.Tests.Sage200Clients
{
    // The delivery addresses module (017) as CustomerDeliveryAddressObjectBindings joins it, over
    // its server (055).
    [Collection("Sage 200 company")]
    public class DeliveryAddressModuleTests : IHandleEvent<BusinessWarningUIEvent>
    {
        /// <summary>
        /// Registered as an instance, so every resolve of IItemPrint in the sheet's container gets
        /// this one object.
        /// </summary>
        private readonly NoWindow _window = new NoWindow();

        // The user answers a warning with its default option, as the warning window's OK does.
        public void Handle(BusinessWarningUIEvent e)
        {
            // Takes the option the warning marks as default by its index in OptionList, then flags
            // the warning as handled and the run to continue; the deletion test relies on that
            // default being the one that deletes.
            var warning = e.WarningArgs.WarningData;
            warning.SelectedOption = warning.OptionList[warning.DefaultOption];
            warning.HasBeenHandled = true;
            e.WarningArgs.ContinueSelected = true;
        }

        private void DeliveryAddressObjects(ContainerBuilder builder)
        {
            // The aggregate services come first; the options service and the module are shared per
            // lifetime scope, the service gets property injection, and the metadata source is
            // built in a lambda.
            builder.RegisterAggregateService<IS200ExceleratorBaseServiceAggregate>();
            builder.RegisterAggregateService<ISLBrowseServiceParams>();
            builder.RegisterType<CustomerDeliveryAddressOptionsService>().As<IOptionsConfigurationService>().InstancePerLifetimeScope();
            builder.RegisterType<DeliveryAddresses>().AsSelf().InstancePerLifetimeScope();
            builder.RegisterType<CustomerDeliveryAddressExceleratorService>().As<ExceleratorServicesBase>().PropertiesAutowired();
            builder.Register(c =>
            {
                // The application is resolved once, and SageVersion is read through the closure
                // each time the metadata source asks for it, not when the source is built.
                var sageApp = c.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();
                return new DeliveryAddressesExcelMetadataSource(c.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
            }).As<IExcelMetaDataSource>();
            builder.RegisterInstance(_window).As<IItemPrint>();
            // This test object is registered as the handler of warning events, so Handle runs for
            // each warning raised during a save.
            builder.RegisterInstance(this).As<IHandleEvent<BusinessWarningUIEvent>>();
        }

        /// <summary>
        /// The customer account is the header column A; description, first address line, postcode
        /// and default flag are the detail columns B to E, on rows 2 to 5.
        /// </summary>
        private ModuleSheet Sheet()
        {
            var sheet = new ModuleSheet(DeliveryAddressObjects, new Prilelia.Sage200.CustomerDeliveryAddress.Server.StandardObjectBindings());
            sheet.AddRange("CustomerDeliveryAddressDTO.AccountReference", "$A$2:$A$5");
            sheet.AddRange("CustomerDeliveryAddressItemDTO.Description", "$B$2:$B$5");
            sheet.AddRange("CustomerDeliveryAddressItemDTO.AddressLine1", "$C$2:$C$5");
            sheet.AddRange("CustomerDeliveryAddressItemDTO.DeliveryPostcode", "$D$2:$D$5");
            sheet.AddRange("CustomerDeliveryAddressItemDTO.IsDefault", "$E$2:$E$5");
            return sheet;
        }

        // A customer of its own for each test, so that runs repeat.
        private static string NewCustomer()
        {
            var customer = CustomerFactory.Factory.CreateNew();
            customer.Reference = TraderModule.NewReference('A');
            customer.Name = "Addressed Ltd";
            // Update stores the new customer before any sheet refers to its reference.
            customer.Update();
            return customer.Reference;
        }

        private static string Addresses(ModuleSheet f, string account) =>
            string.Join(",", f.Module<ICustomerDeliveryAddressAPI>().GetCustomerDeliveryAddressDetails(account)
                .CustomerDeliveryAddressItemList.Select(a => a.Description + ":" + a.AddressLine1 + ":" + a.IsDefault));

        [Fact]
        public void SaveBatch_SavesTheCustomersAddressesWithTheDefault()
        {
            using (var f = Sheet())
            {
                var account = NewCustomer();
                // Row 3 has no account, so its Shop address is the same customer's second one, and
                // it alone is marked default.
                f.Set("A2", account); f.Set("B2", "Warehouse"); f.Set("C2", "1 Dock Road"); f.Set("D2", "NE2 2DD"); f.Set("E2", "N");
                f.Set("B3", "Shop"); f.Set("C3", "5 Market Place"); f.Set("D3", "NE3 3MP"); f.Set("E3", "Y");

                f.Module<DeliveryAddresses>().SaveBatch();

                Assert.Empty(f.User.Failures);
                Assert.Equal("Warehouse:1 Dock Road:N,Shop:5 Market Place:Y", Addresses(f, account));
            }
        }

        // The rows of each customer on the sheet are saved to that customer.
        [Fact]
        public void SaveBatch_TwoCustomers_EachGetsTheirOwnAddresses()
        {
            using (var f = Sheet())
            {
                var first = NewCustomer();
                var second = NewCustomer();
                f.Set("A2", first); f.Set("B2", "Depot");
                f.Set("A3", second); f.Set("B3", "Shop");

                f.Module<DeliveryAddresses>().SaveBatch();

                Assert.Empty(f.User.Failures);
                Assert.Equal(new[] { "Depot::N", "Shop::N" }, new[] { Addresses(f, first), Addresses(f, second) });
            }
        }

        // An address left off a sheet with the index range is deleted when the warning is
        // answered "Delete".
        [Fact]
        public void SaveBatch_AnAddressLeftOffTheSheet_IsDeletedOnDelete()
        {
            using (var f = Sheet())
            {
                // The first save stores Depot and Office. Then F2 = 1 ties row 2 to stored address
                // 1 and row 3 is emptied, so Office is no longer on the sheet. The second save
                // raises the warning, Handle answers it, and only Depot remains, with two results
                // over the two saves.
                f.AddRange("CustomerDeliveryAddressItemDTO.Index", "$F$2:$F$5");
                var account = NewCustomer();
                f.Set("A2", account); f.Set("B2", "Depot"); f.Set("B3", "Office");
                var module = f.Module<DeliveryAddresses>();
                module.SaveBatch();
                f.Set("F2", 1); f.Set("B3", null);

                module.SaveBatch();

                Assert.Empty(f.User.Failures);
                Assert.Equal(2, f.User.Results.Count);
                Assert.Equal("Depot::N", Addresses(f, account));
            }
        }

        [Fact]
        public void Download_PutsTheAddressesOfTheCustomersOnTheSheet()
        {
            using (var f = Sheet())
            {
                var account = NewCustomer();
                f.Set("A2", account); f.Set("B2", "Depot"); f.Set("C2", "7 Yard Lane"); f.Set("E2", "Y");
                f.Set("B3", "Office"); f.Set("C3", "9 High Street");
                var module = f.Module<DeliveryAddresses>();
                module.SaveBatch();
                // Row 2's description is typed over and row 3 is emptied; the account left in A2
                // is what Download fetches by, and it rewrites both rows from the stored
                // addresses.
                f.Set("B2", "typed over"); f.Set("B3", null); f.Set("C3", null);

                module.Download();

                Assert.Empty(f.User.Failures);
                Assert.Equal(new object[] { account, "Depot", "7 Yard Lane", "Y" }, new[] { f.Get("A2"), f.Get("B2"), f.Get("C2"), f.Get("E2") });
                Assert.Equal(new object[] { "Office", "9 High Street" }, new[] { f.Get("B3"), f.Get("C3") });
            }
        }

        [Fact]
        public void Download_WithNoCustomerOnTheSheet_SaysSo()
        {
            using (var f = Sheet())
            {
                f.Module<DeliveryAddresses>().Download();

                // With no account on the sheet, the module reports a failure rather than fetching
                // anything.
                Assert.Equal("No customer found. Please provide customer code for Download.", f.User.Failures.Single().Message);
            }
        }

        // The item print hands the customers picked and the layout chosen to the module's API.
        [Fact]
        public void Print_WritesTheReportForTheCustomersPicked()
        {
            using (var f = Sheet())
            {
                var account = NewCustomer();

                // PrintItems takes the picked accounts and the layout name, and it returns true
                // here.
                Assert.True(f.Module<ICustomerDeliveryAddressAPI>().PrintItems(new[] { account }.ToList(), "#Delivery Addresses.report"));

                // Max takes the matching report file whose name sorts last; that report must show
                // the new customer's primary key in its key filter line.
                var report = File.ReadAllText(Directory.GetFiles(Sage.Accounting.Reporting.Report.Folder, "*-Delivery Addresses.report.txt").Max());
                var key = CustomerFactory.Factory.Fetch(account).PrimaryKey.Value;
                Assert.Contains("Key_SLCustomerAccounts_SLCustomerAccountID = " + key, report);
            }
        }

        // The pick list of delivery addresses is a window, which Mono cannot load: the user takes
        // its first row, and the browse copies it to the order row as the window's OK has it do.
        private class OrderRowAddresses : DeliveryAddressesBrowse<SalesOrderDTO>
        {
            public OrderRowAddresses(ISOPBrowseServices sopBrowseServices, IBrowseServiceBaseParams browseServiceBaseParams)
                : base(sopBrowseServices, browseServiceBaseParams)
            {
            }

            /// <summary>
            /// A fresh ItemSource is filled by SetDataSources, and its first item is handed to
            /// InternalCopyResults as the user's pick, so this relies on the address saved in the
            /// first half of the test being item 0.
            /// </summary>
            public void PickFirst()
            {
                ItemSource = new Prilelia.Excelerator.Types.Browse.ItemSource<DeliveryAddressDTO>();
                SetDataSources();
                InternalCopyResults(new List<DeliveryAddressDTO> { (DeliveryAddressDTO)ItemSource.Items[0] });
            }
        }

        // The sales order server's data access and metadata (058), as its bindings (069) register
        // them, over the server bindings of this part.
        private class SalesOrderServer : Module
        {
            protected override void Load(ContainerBuilder builder)
            {
                builder.RegisterModule(new Prilelia.Sage200.CustomerDeliveryAddress.Server.StandardObjectBindings());
                // The sales order DAO is constructed by hand from its four dependencies and
                // registered as ISOPDAOBase.
                builder.Register(c => new SalesOrdersDAO(c.Resolve<IDAOServiceAggregate>(), c.Resolve<IStockSDAO>(),
                    c.Resolve<INominalAccountSDAO>(), c.Resolve<IItemByExternalId<SOPOrder>>())).As<ISOPDAOBase>();
                builder.RegisterType<SalesOrderMetaDataSource>().As<Prilelia.API.Types.Interfaces.IMetaDataSource>();
            }
        }

        // An address saved here, picked on a sales order row from the delivery address browse
        // (015) that SOPCommonClientObjectBindings joins to the row's address fields, goes to the
        // row whole: city, county and country too, over what the row held.
        [Fact]
        public void AnAddressPickedOnAnOrderRow_IsWrittenWhole()
        {
            // Declared outside the first using, so the second sheet can still use the customer
            // after the first sheet is disposed.
            string account;
            using (var f = Sheet())
            {
                account = NewCustomer();
                f.AddRange("CustomerDeliveryAddressItemDTO.City", "$F$2:$F$5");
                f.AddRange("CustomerDeliveryAddressItemDTO.County", "$G$2:$G$5");
                f.AddRange("CustomerDeliveryAddressItemDTO.Country", "$H$2:$H$5");
                // City, county and country ranges are added so the saved address carries them; the
                // country is stored as IE.
                f.Set("A2", account); f.Set("B2", "Depot"); f.Set("C2", "7 Yard Lane"); f.Set("D2", "T12 Y1"); f.Set("F2", "Cork"); f.Set("G2", "Munster"); f.Set("H2", "IE");
                f.Module<DeliveryAddresses>().SaveBatch();
                Assert.Empty(f.User.Failures);
            }

            // The sales order module's layout (032) on the row.
            using (var order = new ModuleSheet(builder =>
            {
                // The order sheet's container holds the browse bindings, the delivery address
                // options service, the sales order metadata source and the test's browse,
                // registered as itself.
                builder.RegisterModule(new BrowseObjectBindings());
                builder.RegisterType<CustomerDeliveryAddressOptionsService>().As<IOptionsConfigurationService>().InstancePerLifetimeScope();
                builder.Register(c =>
                {
                    var sageApp = c.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();
                    return new SalesOrderExcelMetadataSource(c.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
                }).As<IExcelMetaDataSource>();
                builder.RegisterType<OrderRowAddresses>();
            }, new SalesOrderServer()))
            {
                order.AddRange("SalesOrderDTO.Account", "$A$2:$A$5");
                order.AddRange("SalesOrderDTO.AddressLine1", "$B$2:$B$5");
                order.AddRange("SalesOrderDTO.City", "$C$2:$C$5");
                order.AddRange("SalesOrderDTO.County", "$D$2:$D$5");
                order.AddRange("SalesOrderDTO.Country", "$E$2:$E$5");
                // Row 2 starts with another address in every field, so each assertion below shows
                // a field overwritten.
                order.Set("A2", account); order.Set("B2", "1 Old Road"); order.Set("C2", "Leeds"); order.Set("D2", "Yorkshire"); order.Set("E2", "United Kingdom");
                var browse = order.Module<OrderRowAddresses>();
                // Points the browse at the order on the first row of the ranges, sheet row 2.
                browse.Index = 1;

                browse.PickFirst();

                Assert.Equal(new object[] { "7 Yard Lane", "Cork", "Munster", "Ireland" },
                    new[] { order.Get("B2"), order.Get("C2"), order.Get("D2"), order.Get("E2") });
            }
        }

        // A harmless mistake comes back against its row, and nothing is saved.
        [Fact]
        public void SaveBatch_AnUnknownCustomerOrASecondDefault_IsReportedAgainstItsRow()
        {
            using (var f = Sheet())
            {
                var account = NewCustomer();
                f.Set("A2", "NOSUCH01"); f.Set("B2", "Depot");
                var module = f.Module<DeliveryAddresses>();
                // The first save fails on the unknown account. The second, with the real account
                // but two rows marked default, fails on the duplicate default. The user's errors
                // hold both, in that order; the first names row 1 of the ranges, sheet row 2, and
                // nothing reached the customer.
                module.SaveBatch();
                f.Set("A2", account); f.Set("E2", "Y");
                f.Set("B3", "Shop"); f.Set("E3", "Y");
                module.SaveBatch();

                Assert.Equal(new[] { "CustomerDataValidator.InvalidAccount", "DuplicateCheckValidator.DuplicateDefault" }, f.User.Errors.Select(e => e.MessageId));
                Assert.Equal(1, Convert.ToInt32(f.User.Errors[0].SourceId));
                Assert.Equal("", Addresses(f, account));
            }
        }
    }
}
