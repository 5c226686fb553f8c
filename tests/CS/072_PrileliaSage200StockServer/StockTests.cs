/*
 * Runs the stock API end to end against the demo company. Each test builds a fresh container from
 * the module's bindings, resolves the API through StockModule.Api, saves batches made with
 * StockModule.Batch and NewItem, and reads results back through Download. Item codes come from
 * StockModule.Unique, so a repeated run never meets an item left by an earlier one. Saved items
 * stay in the company, apart from the one the delete test removes. Batch numbers its rows from 1,
 * which is why row failures are expected against SourceId 1.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Licence;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Stock.Server;
using Prilelia.Sage200.Types.Browse;
using Sage.Accounting.Reporting;
using Xunit;

namespace Prilelia.Tests.StockServer
{
    // The stock module's server API as its bindings join it, against the demo company.
    [Collection(StockModule.Company)]
    public class StockTests
    {
        /// <summary>
        /// Downloads one code and returns null when it is not found. The tests use that null as
        /// proof that a refused save wrote nothing. SingleOrDefault would throw if the call ever
        /// returned more than one item.
        /// </summary>
        private static StockDto Download(IStockAPI api, string code) =>
            api.Downloads(new MasterDataServiceArgs(new List<object> { code })).SingleOrDefault();

        [Fact]
        public void NewItemIsSavedWithItsUnitLocationAndSupplierAndDownloaded()
        {
            using (var container = StockModule.Build(new StandardObjectBindings()))
            {
                var api = StockModule.Api<IStockAPI>(container);
                var code = StockModule.Unique("S");

                // Save is reached through IBusinessAPI and its result is cast back to
                // StockBaseDto. An unexpected result type would fail here with an invalid cast
                // rather than at an assertion.
                var saved = (StockBaseDto)((IBusinessAPI)api).Save(StockModule.Batch(StockModule.NewItem(code)));

                // An empty batch ErrorList means the row passed. The reads below then check that
                // each field NewItem set comes back as it was sent.
                Assert.Empty(saved.ErrorList);
                var download = Download(api, code);
                Assert.Equal("Test item", download.Name);
                Assert.Equal("FIN", download.ProductGroupCode);
                Assert.Equal("Box", download.StockUnit);
                var location = download.Locations.Single();
                Assert.Equal("Home", location.Warehouse);
                Assert.Equal(40, location.MaximumLevel);
                // Comparing whole sequences checks the number of bins as well as the name, so an
                // extra or doubled bin fails.
                Assert.Equal(new[] { "B1" }, location.BinItems.Select(b => b.Bin));
                Assert.Equal("SUP001", download.Supplier1.AccountReference);
                Assert.Equal("SD-" + code, download.Supplier1.SupplierStockCode);
                Assert.Equal(12m, download.Supplier1.UsualOrderQuantity);
            }
        }

        // The company's first unit is the one a new item starts with: saved in it, the item
        // keeps it as its stock unit.
        [Fact]
        public void NewItemSavedInTheFirstUnitDownloadsWithIt()
        {
            using (var container = StockModule.Build(new StandardObjectBindings()))
            {
                var api = StockModule.Api<IStockAPI>(container);
                var item = StockModule.NewItem(StockModule.Unique("S"));
                // Only the unit differs from the item in the first test.
                item.StockUnit = "Each";

                Assert.Empty(((IBusinessAPI)api).Save(StockModule.Batch(item)).ErrorList);

                Assert.Equal("Each", Download(api, item.Code).StockUnit);
            }
        }

        // A bin new to a second location is added there, though the first location has a bin
        // of the same name.
        [Fact]
        public void AnAddedLocationGetsItsBinWhereTheFirstLocationHasOneOfThatName()
        {
            using (var container = StockModule.Build(new StandardObjectBindings()))
            {
                var api = StockModule.Api<IStockAPI>(container);
                var item = StockModule.NewItem(StockModule.Unique("S"));
                Assert.Empty(((IBusinessAPI)api).Save(StockModule.Batch(item)).ErrorList);
                // A second NewItem under the same code amends the saved item. It repeats Home with
                // bin B1 and adds a Northern location whose bin has the same name.
                var amended = StockModule.NewItem(item.Code);
                var northern = new LocationStockDto { Warehouse = "Northern", BinItems = new BinList() };
                northern.BinItems.Add(new BinDTO { Bin = "B1" });
                amended.Locations.Add(northern);

                Assert.Empty(((IBusinessAPI)api).Save(StockModule.Batch(amended)).ErrorList);

                // The warehouse:bin pairs are sorted before comparing, so the check holds whatever
                // order locations come back in. It fails if either bin is missing or doubled.
                Assert.Equal(new[] { "Home:B1", "Northern:B1" },
                    Download(api, item.Code).Locations.SelectMany(l => l.BinItems.Select(b => l.Warehouse + ":" + b.Bin)).OrderBy(b => b));
            }
        }

        [Fact]
        public void DeleteRemovesAnItemButKeepsOneHoldingStockAndRefusesAnUnknownCode()
        {
            using (var container = StockModule.Build(new StandardObjectBindings()))
            {
                var api = StockModule.Api<IStockAPI>(container);
                var code = StockModule.Unique("S");
                Assert.Empty(((IBusinessAPI)api).Save(StockModule.Batch(StockModule.NewItem(code))).ErrorList);

                // Both codes go in one call, and each gets its own result row, matched by
                // Reference. The new item is deleted, so IsDelete is true. WIDGET is kept, with
                // IsDelete left null and the reason in Name, which mentions its stock.
                var results = api.Delete(new List<string> { code, "WIDGET" });

                Assert.True(results.Single(r => r.Reference == code).IsDelete);
                Assert.Null(Download(api, code));
                var kept = results.Single(r => r.Reference == "WIDGET");
                Assert.Null(kept.IsDelete);
                Assert.StartsWith("This item cannot be deleted while there is: a quantity in stock", kept.Name);
                Assert.NotNull(Download(api, "WIDGET"));
                // An unknown code is handled differently: the whole call throws a plain Exception
                // with this exact message instead of returning a row.
                var unknown = Assert.Throws<System.Exception>(() => api.Delete(new List<string> { "NOSUCHITEM" }));
                Assert.Equal("Invalid stock code : NOSUCHITEM", unknown.Message);
            }
        }

        [Fact]
        public void PrintWritesTheStockItemReportForTheChosenItems()
        {
            using (var container = StockModule.Build(new StandardObjectBindings()))
            {
                var api = StockModule.Api<IStockAPI>(container);

                // PrintItems returns true for the chosen code. The text file at Report.LastFile is
                // then read back to see what was printed.
                Assert.True(api.PrintItems(new List<string> { "BOLT" }, @"stock\Stock Item Details.report"));

                var report = File.ReadAllText(Report.LastFile);
                Assert.Contains(@"Report: stock\Stock Item Details.report", report);
                // Both the selection criterion and the item row are checked. The absence of WIDGET
                // shows the report was limited to the chosen code.
                Assert.Contains("StockItemCode = BOLT", report);
                Assert.Contains("Code=BOLT", report);
                Assert.DoesNotContain("Code=WIDGET", report);
            }
        }

        [Fact]
        public void UnlicensedSaveIsRefusedAndNothingIsSaved()
        {
            // Only IsLicenced is false. The licence double returns this summary for every product
            // code it is asked about.
            var licence = new StockLicence { Summary = new LicenceDataDTO { IsLicenced = false } };
            using (var container = StockModule.Build(new StandardObjectBindings(), licence))
            {
                var api = StockModule.Api<IStockAPI>(container);
                var code = StockModule.Unique("S");

                // The refusal has to come before anything is written; the null download below
                // confirms that.
                var ex = Assert.Throws<LicenceException>(() => ((IBusinessAPI)api).Save(StockModule.Batch(StockModule.NewItem(code))));

                Assert.Equal("ES200STMSTPR Error: Product not licenced", ex.Message);
                Assert.Null(Download(api, code));
            }
        }

        [Fact]
        public void InvalidRowsComeBackWithTheirFailureAndAreNotSaved()
        {
            using (var container = StockModule.Build(new StandardObjectBindings()))
            {
                var api = StockModule.Api<IStockAPI>(container);

                // Saves a one-item batch, checks nothing was written, and returns the row's only
                // error as "MessageId: Description". The error is read from the item passed in,
                // not from the returned batch. Single fails the test if the row has none or more
                // than one, and SourceId 1 is the row number Batch gave it.
                string Failure(StockDto item)
                {
                    var saved = ((IBusinessAPI)api).Save(StockModule.Batch(item));
                    Assert.Null(Download(api, item.Code));
                    var error = item.ErrorList.Single();
                    Assert.Equal(1, error.SourceId);
                    return error.MessageId + ": " + error.Description;
                }

                var blankName = StockModule.NewItem(StockModule.Unique("S"));
                // A single space counts as a blank description, not only an empty string.
                blankName.Name = " ";
                Assert.Equal("StockValidator.BlankNameException: The Item description is either missing or empty.", Failure(blankName));
                var unknownGroup = StockModule.NewItem(StockModule.Unique("S"));
                unknownGroup.ProductGroupCode = "NOPE";
                Assert.Equal("StockValidator.InvalidProductGroupException: The Product Group does not exist.", Failure(unknownGroup));
                // NewItem's warehouse argument puts the item's one location in a warehouse that
                // does not exist.
                Assert.Equal("LocationValidator.InvalidWarehouse: Invalid warehouse name", Failure(StockModule.NewItem(StockModule.Unique("S"), "Nowhere")));
                var unknownSupplier = StockModule.NewItem(StockModule.Unique("S"));
                unknownSupplier.Supplier1.AccountReference = "NOSUP";
                Assert.Equal("SupplierNotValid: 'NOSUP' is not a valid supplier account code", Failure(unknownSupplier));
                var minimumOverMaximum = StockModule.NewItem(StockModule.Unique("S"));
                // 50 is above the maximum of 40 that NewItem sets. Only the message prefix is
                // checked.
                minimumOverMaximum.Locations[0].MinimumLevel = 50;
                Assert.StartsWith("LocationValidator.MinimumStockValueGreater: ", Failure(minimumOverMaximum));
                // An unknown unit yields two errors on the row, so Failure, which needs exactly
                // one, cannot be used. Both message ids are checked in the order they come back.
                var unknownUnit = StockModule.NewItem(StockModule.Unique("S"));
                unknownUnit.StockUnit = "Crate";
                unknownUnit.TaxCode = "Standard rated";
                ((IBusinessAPI)api).Save(StockModule.Batch(unknownUnit));
                Assert.Null(Download(api, unknownUnit.Code));
                Assert.Equal(new[] { "StockItemValidator.InvalidUOM", "StockValidator.InvalidStockUnitException" }, unknownUnit.ErrorList.Select(e => e.MessageId));
            }
        }
    }
}
