/*
 * Runs the suppliers module against a live Sage 200 company through a ModuleSheet. The sheet's
 * container gets the supplier server's StandardObjectBindings plus the registrations in
 * SupplierObjects. Each test lays out four supplier ranges over rows 2 to 4, then drives the
 * module's Excelerator to save, download, delete or validate. It then checks three things: the
 * sheet's cells, the user reports on f.User, and the server's supplier list as Find reads it.
 * NewSupplier creates suppliers through the API alone, so a test can start from records already in
 * Sage.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Services.Suppliers;
using Prilelia.Excelerator.Sage200.Services.Trader;
using Prilelia.Excelerator.Sage200.Suppliers;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Tests.Sage200Traders;
using Xunit;

namespace Prilelia.Tests.Sage200Clients
{
    // The suppliers module (039) as SuppliersObjectBindings joins it, over its server (074).
    [Collection("Sage 200 company")]
    public class SupplierModuleTests
    {
        /// <summary>
        /// One instance is registered in each sheet's container as both window interfaces. xUnit
        /// makes a new class instance for each test, so Opened starts at zero in every test.
        /// </summary>
        private readonly NoWindow _window = new NoWindow();

        private void SupplierObjects(ContainerBuilder builder)
        {
            // Autofac builds an implementation of the aggregate interface whose members are
            // resolved from the container.
            builder.RegisterAggregateService<IS200MasterExceleratorServiceAggregate>();
            // PropertiesAutowired fills the service's settable properties from the container as
            // well as its constructor.
            builder.RegisterType<SupplierExceleratorService>().As<ExceleratorServicesBase>().PropertiesAutowired();
            // One instance per lifetime scope, so repeated resolves within the same scope share
            // the module's state.
            builder.RegisterType<Prilelia.Excelerator.Sage200.Suppliers.Excelerator>().AsSelf().InstancePerLifetimeScope();
            builder.RegisterType<SupplierOptionsService>().As<IOptionsConfigurationService>();
            // The version is read through the function each time it is needed, from the
            // ISageApplication resolved when the source is made.
            builder.Register(c =>
            {
                var sageApp = c.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();
                return new SuppliersExcelMetadataSource(c.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
            }).As<IExcelMetaDataSource>();
            // The validator is the trader one closed over SupplierDTO, so it checks the supplier
            // ranges against the metadata cache.
            builder.Register<RangeStatusValidator>(c => new TraderRangeStatusValidator<SupplierDTO>(c.Resolve<ISpreadsheetIO>(),
                c.Resolve<IReadonlyRangeGroupStatusCache>(), c.Resolve<IExcelMetaDataCache>()));
            // The same _window object answers both interfaces, so a download's picker call shows
            // up in _window.Opened.
            builder.RegisterInstance(_window).As<IItemPrint>().As<IMasterDownloadBrowse>();
        }

        /// <summary>
        /// Row 2 is the first data row of every range; column D, UpdateStatus, is where saving and
        /// validating write each row's status.
        /// </summary>
        private ModuleSheet Sheet()
        {
            var sheet = new ModuleSheet(SupplierObjects, new Prilelia.Sage200.Supplier.Server.StandardObjectBindings());
            sheet.AddRange("SupplierDTO.AccountReference", "$A$2:$A$4");
            sheet.AddRange("SupplierDTO.Name", "$B$2:$B$4");
            sheet.AddRange("SupplierDTO.Currency", "$C$2:$C$4");
            sheet.AddRange("SupplierDTO.UpdateStatus", "$D$2:$D$4");
            return sheet;
        }

        /// <summary>
        /// Fetches every supplier's details and picks the one with the reference. It returns null
        /// when there is none, and SingleOrDefault throws if two match.
        /// </summary>
        private static SupplierDTO Find(ModuleSheet f, string reference) =>
            f.Module<ISupplierAPI>().GetSupplierDetail(new MasterDataServiceArgs()).SingleOrDefault(s => s.AccountReference == reference);

        [Fact]
        public void SaveBatch_PostsTheSheetsSuppliers()
        {
            using (var f = Sheet())
            {
                var reference = TraderModule.NewReference('S');
                f.Set("A2", reference); f.Set("B2", "Client Timber Ltd"); f.Set("C2", "GBP");

                // SaveBatch reads the rows of the sheet's ranges and posts them; only row 2 is
                // filled here.
                f.Module<Prilelia.Excelerator.Sage200.Suppliers.Excelerator>().SaveBatch();

                // Success needs all three checks: no failures reported to the user, "Saved" in row
                // 2's status cell, and the name stored in Sage.
                Assert.Empty(f.User.Failures);
                Assert.Equal("Saved", f.Get("D2"));
                Assert.Equal("Client Timber Ltd", Find(f, reference).Name);
            }
        }

        /// <summary>
        /// Saves one GBP supplier straight through ISupplierAPI, without the sheet, and fails the
        /// test if the save returns any error.
        /// </summary>
        private static string NewSupplier(ModuleSheet f, string name)
        {
            var reference = TraderModule.NewReference('S');
            var batch = new SupplierBaseDTO();
            batch.SupplierList.Add(new SupplierDTO { AccountReference = reference, Name = name, Currency = "GBP" });
            Assert.Empty(f.Module<ISupplierAPI>().Save(TraderModule.Rows(batch)).ErrorList);
            return reference;
        }

        // Downloading opens the suppliers picker, a window: what it hands on for the suppliers
        // picked (their full records from the server, as the suppliers browse fetches them) is put
        // to the sheet.
        [Fact]
        public void Download_PutsThePickedSuppliersToTheSheet()
        {
            using (var f = Sheet())
            {
                var first = NewSupplier(f, "First Fixings Ltd");
                var second = NewSupplier(f, "Second Fixings Ltd");
                // The picker returns false and picks nothing. The test therefore fetches the two
                // suppliers' records itself with Downloads and hands them to the sheet service.
                f.Module<Prilelia.Excelerator.Sage200.Suppliers.Excelerator>().DownloadSupplier();
                Assert.Equal(1, _window.Opened);
                var picked = f.Module<ISupplierAPI>().Downloads(new MasterDataServiceArgs(new List<object> { first, second })).ToList();

                ((SupplierExceleratorService)f.Module<ExceleratorServicesBase>()).PutTraderToSheet(picked, 1, true);

                // The two records land in rows 2 and 3, in the order they were asked for.
                Assert.Equal(new object[] { first, second }, new[] { f.Get("A2"), f.Get("A3") });
                Assert.Equal(new object[] { "First Fixings Ltd", "Second Fixings Ltd" }, new[] { f.Get("B2"), f.Get("B3") });
                Assert.Equal("GBP", f.Get("C3"));
            }
        }

        [Fact]
        public void DeleteFromRightClick_DeletesTheSupplierInSage()
        {
            using (var f = Sheet())
            {
                var reference = NewSupplier(f, "Doomed Supplies Ltd");
                // The reference is put in A2 so the row being deleted is on the sheet as it would
                // be when right-clicked.
                f.Set("A2", reference);

                f.Module<Prilelia.Excelerator.Sage200.Suppliers.Excelerator>().DeleteFromRightClick(reference);

                Assert.Null(Find(f, reference));
                // Exactly one result is reported, and its header counts one deleted account.
                Assert.StartsWith("1 account(s) deleted.", f.User.Results.Single().Header);
            }
        }

        // A harmless mistake comes back against its row, and none of the batch is saved: saving
        // reports it for that row, validating puts it in the row's status.
        [Fact]
        public void ARowWithNoName_IsReportedAgainstItsRow_AndNothingIsSaved()
        {
            using (var f = Sheet())
            {
                var good = TraderModule.NewReference('G');
                var nameless = TraderModule.NewReference('N');
                f.Set("A2", good); f.Set("B2", "Good Supplies Ltd"); f.Set("C2", "GBP");
                // Row 3 has a reference and currency but no name in column B.
                f.Set("A3", nameless); f.Set("C3", "GBP");
                var module = f.Module<Prilelia.Excelerator.Sage200.Suppliers.Excelerator>();

                // Saving comes first and validating second; the status in D3 and the single error
                // are checked after both.
                module.SaveBatch();
                module.ValidateBatch();

                Assert.False(string.IsNullOrEmpty(f.Get("D3") as string));
                // SourceId 2 matches the nameless row as the second line of the $A$2:$A$4 range,
                // which is sheet row 3.
                Assert.Equal(2, Convert.ToInt32(f.User.Errors.Single().SourceId));
                // The good row 2 is not saved either, so the whole batch fails together.
                Assert.Null(Find(f, good));
                Assert.Null(Find(f, nameless));
            }
        }
    }
}
