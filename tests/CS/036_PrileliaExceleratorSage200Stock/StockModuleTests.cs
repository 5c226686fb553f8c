/*
 * Drives the stock Excelerator's batch save, validate, download and delete over the item sheet
 * that StockSheet.ItemSheet names in columns A to J. After each command, the outcome is checked
 * both on the sheet and in the company, read back through the module's IStockAPI. Each test builds
 * its own fixture in a using block and fills rows with Set before calling a single Excelerator
 * command. New items take their code from StockModule.Unique, while WIDGET and GADGET are items
 * the company already holds.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Services.Stock;
using Prilelia.Excelerator.Sage200.Stock;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Stock.Server;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Tests.Sage200Client;
using Prilelia.Tests.StockServer;
using Xunit;
using StockExcelerator = Prilelia.Excelerator.Sage200.Stock.Excelerator;

namespace Prilelia.Tests.StockClient
{
    /// <summary>
    /// Tests in one xUnit collection do not run in parallel, and every test here reads and writes
    /// the same company.
    /// </summary>
    [Collection(StockModule.Company)]
    public class StockModuleTests
    {
        /// <summary>
        /// Asks the API for one code. SingleOrDefault gives null when the company has no such item,
        /// which is how the declined-save and delete tests prove absence. It throws if more than
        /// one item comes back.
        /// </summary>
        private static StockDto InCompany(ClientModule f, string code) =>
            f.Container.Resolve<IStockAPI>().Downloads(new MasterDataServiceArgs(new List<object> { code })).SingleOrDefault();

        /// <summary>
        /// Fills every column of the row except E, the UpdateStatus range the Excelerator writes
        /// each row's outcome into. The supplier stock code is derived from the item code (code X
        /// gives SD-X), which the save test matches.
        /// </summary>
        private static void NewItemRow(ClientModule f, int row, string code, string productGroup = "FIN")
        {
            f.Set("A" + row, code); f.Set("B" + row, "Test item"); f.Set("C" + row, productGroup); f.Set("D" + row, "Box");
            f.Set("F" + row, "Home"); f.Set("G" + row, 40); f.Set("H" + row, "B1"); f.Set("I" + row, "SUP001"); f.Set("J" + row, "SD-" + code);
        }

        [Fact]
        public void SaveBatch_CreatesEachItemWithItsUnitLocationBinAndSupplier()
        {
            using (var f = StockSheet.ItemSheet())
            {
                var code = StockModule.Unique("S");
                NewItemRow(f, 2, code);

                // The sheet carries a warehouse column, so the save first asks whether to save
                // with locations, and with the answer the fixture gives here the save goes on.
                f.Excelerator<StockExcelerator>().SaveBatch();

                Assert.StartsWith("Location range exists on the sheet. Do you want to save with locations?", f.User.Asked.Single());
                Assert.Equal("Single Product " + code + " saved.", f.User.Results.Single().Header);
                var saved = InCompany(f, code);
                Assert.Equal(("Box", "FIN"), (saved.StockUnit, saved.ProductGroupCode));
                // Distinct: the first item the stand-in company saves in a process gets its warehouse
                // twice (a fault of the server side, reported).
                Assert.Equal(new (string, double?, string)[] { ("Home", 40d, "B1") }, saved.Locations.Select(l => (l.Warehouse, l.MaximumLevel, l.BinItems.Single().Bin)).Distinct());
                Assert.Equal(("SUP001", "SD-" + code), (saved.Supplier1.AccountReference, saved.Supplier1.SupplierStockCode));
            }
        }

        [Fact]
        public void SaveBatch_WhenTheUserDoesNotGoOnWithLocations_SavesNothing()
        {
            using (var f = StockSheet.ItemSheet())
            {
                var code = StockModule.Unique("S");
                NewItemRow(f, 2, code);
                // Declining the locations question stops the whole batch: no item is written and
                // no results are reported.
                f.User.Answer = false;

                f.Excelerator<StockExcelerator>().SaveBatch();

                Assert.Null(InCompany(f, code));
                Assert.Empty(f.User.Results);
            }
        }

        [Fact]
        public void SaveBatch_WithoutALicence_IsRefused_AndChangesNothing()
        {
            using (var f = StockSheet.ItemSheet())
            {
                // Only the licence summary changes. Row 2 renames WIDGET, so its name still being
                // Widget afterwards shows the refusal came before any write.
                f.Licence.Summary = new Prilelia.API.Types.Licence.LicenceDataDTO { IsLicenced = false };
                f.Set("A2", "WIDGET"); f.Set("B2", "Renamed widget"); f.Set("C2", "FIN"); f.Set("D2", "Each"); f.Set("F2", "Home");

                var refused = Assert.Throws<Prilelia.API.Types.Licence.LicenceException>(() => f.Excelerator<StockExcelerator>().SaveBatch());

                Assert.Equal("ES200STMSTPR Error: Product not licenced", refused.Message);
                Assert.Equal("Widget", InCompany(f, "WIDGET").Name);
            }
        }

        [Fact]
        public void ValidateBatch_PutsEachRowsFault_OnItsRow()
        {
            using (var f = StockSheet.ItemSheet())
            {
                f.Set("A2", "WIDGET"); f.Set("B2", "Widget"); f.Set("C2", "FIN"); f.Set("D2", "Each"); f.Set("F2", "Home");
                f.Set("A3", "GADGET"); f.Set("B3", "Gadget"); f.Set("C3", "NOSUCH"); f.Set("D3", "Each"); f.Set("F3", "Home");

                // Validation writes each row's verdict to column E without saving: row 2 passes as
                // Awaiting, and row 3 fails on its unknown group. GADGET keeps the FIN group it
                // has in the company.
                f.Excelerator<StockExcelerator>().ValidateBatch();

                Assert.Equal("Awaiting", f.Get("E2"));
                Assert.Equal("The Product Group does not exist.", f.Get("E3"));
                Assert.Equal("FIN", InCompany(f, "GADGET").ProductGroupCode);
            }
        }

        [Fact]
        public void DownloadStockItem_PutsThePickedItemOnTheSheet_OneRowPerLocation()
        {
            using (var f = StockSheet.ItemSheet())
            {
                // The picker is registered once per lifetime scope, so the code added here is the
                // one the download reads when it shows the picker.
                f.Container.Resolve<StockPicker>().Codes.Add("WIDGET");

                f.Excelerator<StockExcelerator>().DownloadStockItem();

                // WIDGET has two locations. The first row carries the item's fields with Home, the
                // second only Northern with the code cell empty, and row 4 stays blank.
                Assert.Equal(new object[] { "WIDGET", "Widget", "Each", "Home" }, new[] { f.Get("A2"), f.Get("B2"), f.Get("D2"), f.Get("F2") });
                Assert.Equal(new object[] { null, "Northern" }, new[] { f.Get("A3"), f.Get("F3") });
                Assert.Null(f.Get("F4"));
            }
        }

        [Fact]
        public void DeleteStocks_DeletesTheSheetsItems_AndPutsEachOutcomeOnItsRow()
        {
            using (var f = StockSheet.ItemSheet())
            {
                var code = StockModule.Unique("S");
                NewItemRow(f, 2, code);
                // Saving first gives row 2 a fresh item with no stock, which the delete can
                // remove. Row 3's WIDGET holds stock, so its deletion is refused and the reason
                // lands in E3.
                f.Excelerator<StockExcelerator>().SaveBatch();
                f.Set("A3", "WIDGET"); f.Set("B3", "Widget"); f.Set("C3", "FIN");

                f.Excelerator<StockExcelerator>().DeleteStocks();

                Assert.Null(InCompany(f, code));
                Assert.NotNull(InCompany(f, "WIDGET"));
                Assert.Equal("Stock Item deleted.", f.Get("E2"));
                Assert.StartsWith("This item cannot be deleted while there is: a quantity in stock", (string)f.Get("E3"));
            }
        }
    }
}
