/*
 * Drives the price bands Excelerator end to end against the shared company. Each test builds a
 * sheet with PriceBandSheet.Create, maps DTO fields to cells with AddRange and sets cells. It then
 * runs SaveBatch, Download, PopulateFromSheetWithConfirmation or the report, and checks the sheet,
 * what the user was shown, and the prices read back through IPriceBandsAPI. SavedBand gives each
 * band a unique name, so tests writing to the same company never share a band. Download tests
 * choose the bands by filling DownloadWizard.PriceBands before calling Download; an empty list
 * acts as a cancelled wizard.
 */
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.PriceBands;
using Prilelia.Tests.Sage200Client;
using Prilelia.Tests.StockServer;
using Xunit;
using PriceBandsExcelerator = Prilelia.Excelerator.Sage200.PriceBands.Excelerator;

namespace Prilelia.Tests.PriceBandsClient
{
    // The price bands module against the demo company: a list sheet (one row per band line) and
    // a side-by-side sheet (one row per stock item, a block of columns per band).
    [Collection(StockModule.Company)]
    public class PriceBandModuleTests
    {
        /// <summary>
        /// List layout: every band line is one row from 2 to 30, with name, description, stock item
        /// and price in columns A to D. SavedBand and the download tests read and write these exact
        /// cells.
        /// </summary>
        private static ClientModule ListSheet()
        {
            var f = PriceBandSheet.Create(sideBySide: false);
            f.AddRange("PriceBandsExtDTO.Name", "$A$2:$A$30");
            f.AddRange("PriceBandsExtDTO.Description", "$B$2:$B$30");
            f.AddRange("PriceBandsDetailDTO.StockItemCode", "$C$2:$C$30");
            f.AddRange("PriceBandsDetailDTO.Price", "$D$2:$D$30");
            return f;
        }

        private static ClientModule SideBySideSheet()
        {
            // Two band blocks: row 1 names each band (B1, C1), and rows 3 to 30 hold the item code
            // in A and each band's price under its name. Row 2 is mapped to nothing.
            var f = PriceBandSheet.Create(sideBySide: true, bands: 2);
            f.AddRange("PriceBandsBaseDTO.StockItemCode", "$A$3:$A$30");
            f.AddRange("PriceBandsBaseDTO.MainPriceBand.MainPriceBand_1.Name", "$B$1");
            f.AddRange("PriceBandsBaseDTO.MainPriceBand.MainPriceBand_1.Price", "$B$3:$B$30");
            f.AddRange("PriceBandsBaseDTO.MainPriceBand.MainPriceBand_2.Name", "$C$1");
            f.AddRange("PriceBandsBaseDTO.MainPriceBand.MainPriceBand_2.Price", "$C$3:$C$30");
            return f;
        }

        /// <summary>
        /// Reads one band back with download type ALL. Single throws unless exactly one band comes
        /// back for the name, and ToDictionary throws on a repeated stock item code, so indexing by
        /// code also checks that each item appears once.
        /// </summary>
        private static Dictionary<string, decimal?> PricesInCompany(ClientModule f, string band) =>
            f.Container.Resolve<IPriceBandsAPI>().GetPriceBandByParameters(new PriceBandsDataServiceArgs(
                    new PriceBandDownloadParameters(band, PriceBandDownloadType.ALL, null), new List<string>()))
                .Single().PriceBandDetailList.ToDictionary(x => x.StockItemCode, x => x.Price);

        // A new band saved from a list sheet, with its prices for two items.
        private static string SavedBand(ClientModule f)
        {
            // Row 3 leaves the name and description blank, yet BOLT's 0.08 is read back under this
            // same name, so a blank name continues the band named above it.
            var name = StockModule.Unique("Band ");
            f.Set("A2", name); f.Set("B2", "Test band"); f.Set("C2", "WIDGET"); f.Set("D2", 8.5);
            f.Set("C3", "BOLT"); f.Set("D3", 0.08);
            f.Excelerator<PriceBandsExcelerator>().SaveBatch();
            return name;
        }

        [Fact]
        public void SaveBatch_SavesEachBandsPricesInTheCompany_AndListsTheBands()
        {
            using (var f = ListSheet())
            {
                var name = SavedBand(f);

                var prices = PricesInCompany(f, name);
                // Both prices are compared as one tuple, so a failure shows both values. The
                // sheet's doubles 8.5 and 0.08 come back from the company as decimals.
                Assert.Equal((8.5m, 0.08m), (prices["WIDGET"], prices["BOLT"]));
                // One result row is listed, cast to IList; its first element is the band's name.
                var band = (System.Collections.IList)f.User.Results.Single().ResultsList.Single();
                Assert.Equal(name, band[0]);
            }
        }

        [Fact]
        public void SaveBatch_SideBySide_SavesEachBandsPricesOfTheSheetsItems()
        {
            string name;
            // The band is saved from a list sheet whose module is disposed first. The side-by-side
            // sheet then names the band in B1, so column B carries its prices.
            using (var f = ListSheet()) name = SavedBand(f);
            using (var f = SideBySideSheet())
            {
                f.Set("B1", name);
                f.Set("A3", "WIDGET"); f.Set("B3", 7.25);

                f.Excelerator<PriceBandsExcelerator>().SaveBatch();

                // 7.25 replaces the 8.5 saved from the list sheet, so a side-by-side save updates
                // an existing band line.
                Assert.Equal(7.25m, PricesInCompany(f, name)["WIDGET"]);
            }
        }

        [Fact]
        public void SaveBatch_ReportsAnUnknownStockItemWithItsRow_AndSavesNoBand()
        {
            using (var f = ListSheet())
            {
                var name = StockModule.Unique("Band ");
                // NOSUCH is not a stock item of the company, so this row's line cannot be saved.
                f.Set("A2", name); f.Set("B2", "Test band"); f.Set("C2", "NOSUCH"); f.Set("D2", 8.5);
                f.Excelerator<PriceBandsExcelerator>().SaveBatch();
                var error = f.User.Shown.OfType<BusinessErrorDTOEvent>().Single().ErrorMessageDto;
                // The only line sits on sheet row 2, the first row of the mapped range, and the
                // error's SourceId for it is 1.
                Assert.Equal(("Invalid Stock Item or references a Kit Item", (object)1), (error.Description, error.SourceId));
                // An empty result shows that the failed batch left no band under this name.
                Assert.Empty(f.Container.Resolve<IPriceBandsAPI>().GetPriceBandByParameters(new PriceBandsDataServiceArgs(
                    new PriceBandDownloadParameters(name, PriceBandDownloadType.ALL, null), new List<string>())));
            }
        }

        [Fact]
        public void Download_SingleList_PutsTheChosenBandOnTheSheet_AndACancelledWizardNothing()
        {
            using (var f = ListSheet())
            {
                var name = SavedBand(f);
                // Blanks A2 to D3, so anything on the sheet afterwards can only have come from a
                // download.
                for (var row = 2; row <= 3; row++) foreach (var column in "ABCD") f.Set(column.ToString() + row, null);
                // DownloadWizard is one instance per lifetime scope, so this is the instance that
                // answers the download's selection event.
                var wizard = f.Container.Resolve<DownloadWizard>();

                // With PriceBands still empty, the wizard returns a default result, and nothing is
                // written.
                f.Excelerator<PriceBandsExcelerator>().Download();
                Assert.Null(f.Get("C2"));

                wizard.PriceBands.Add(name);
                f.Excelerator<PriceBandsExcelerator>().Download();

                // Scans rows 2 to 30 (29 rows) and maps each filled stock code to its price, so
                // the test does not depend on the row each item lands on.
                var lines = Enumerable.Range(2, 29).Where(r => f.Get("C" + r) != null).ToDictionary(r => (string)f.Get("C" + r), r => f.Get("D" + r));
                Assert.Equal(name, f.Get("A2"));
                // Downloaded prices land on the sheet as doubles, not decimals.
                Assert.Equal((8.5, 0.08), ((double)lines["WIDGET"], (double)lines["BOLT"]));
            }
        }

        [Fact]
        public void Download_SideBySide_StartsFromTheSheetsBands_AndPutsEachBandInItsColumns()
        {
            string name;
            using (var f = ListSheet()) name = SavedBand(f);
            using (var f = SideBySideSheet())
            {
                // Only C1 names a band; B1 stays blank. So the sheet offers the wizard a single
                // default band.
                f.Set("C1", name);
                var wizard = f.Container.Resolve<DownloadWizard>();
                wizard.PriceBands.AddRange(new[] { "Standard", name });

                f.Excelerator<PriceBandsExcelerator>().Download();

                // SheetPriceBands holds the sheet's bands as the selection event offered them: one
                // entry, the band from C1.
                Assert.Equal(name, wizard.SheetPriceBands.Single().Item1);
                // Band names are written in the order the wizard listed them: Standard in B1, the
                // saved band in C1.
                Assert.Equal(new object[] { "Standard", name }, new[] { f.Get("B1"), f.Get("C1") });
                // Keys rows 3 to 30 (28 rows) by item code. WIDGET's row then gives its Standard
                // price 10 in B and the saved band's 8.5 in C.
                var rows = Enumerable.Range(3, 28).Where(r => f.Get("A" + r) != null).ToDictionary(r => (string)f.Get("A" + r));
                Assert.Equal((10d, 8.5d), ((double)f.Get("B" + rows["WIDGET"]), (double)f.Get("C" + rows["WIDGET"])));
            }
        }

        [Fact]
        public void PopulateFromSheet_SideBySide_FillsEachBandsPriceOfTheSheetsItems()
        {
            using (var f = SideBySideSheet())
            {
                // Only B1 names a band, so column C has no band and its cells stay empty.
                f.Set("B1", "Standard");
                f.Set("A3", "WIDGET"); f.Set("A4", "BOLT");

                f.Excelerator<PriceBandsExcelerator>().PopulateFromSheetWithConfirmation();

                // 10 is WIDGET's Standard price, the same value the side-by-side download test
                // reads. BOLT only has to get some price.
                Assert.Equal(10d, f.Get("B3"));
                Assert.NotNull(f.Get("B4"));
                Assert.Null(f.Get("C3"));
            }
        }

        [Fact]
        public void Download_WithTheListTemplate_WhileSideBySideIsSet_SaysTheStockRangeIsMissing()
        {
            // The side-by-side option is on, but only a list-layout name range is mapped, so there
            // is no stock item range.
            using (var f = PriceBandSheet.Create(sideBySide: true))
            {
                f.AddRange("PriceBandsExtDTO.Name", "$A$2:$A$30");
                var wizard = f.Container.Resolve<DownloadWizard>();
                wizard.PriceBands.Add("Standard");

                f.Excelerator<PriceBandsExcelerator>().Download();

                Assert.StartsWith("Stock Item range not found on the sheet.", f.User.Errors.Single());
                // The range error stops the download before any selection event, so
                // SheetPriceBands stays null.
                Assert.Null(wizard.SheetPriceBands);
            }
        }
            [Fact]
        public void PrintReport_RunsOnlyWhenTheSheetsRangesAreValid_ElseShowsTheRangeErrors()
        {
            using (var f = ListSheet())
            {
                f.Excelerator<PriceBandsExcelerator>().PrintPriceBookItemPricesPriceBandsReport();
                // PriceBandPrint is one instance per lifetime scope, so this is the counter the
                // report call incremented.
                Assert.Equal(1, f.Container.Resolve<PriceBandPrint>().Printed);
            }
            using (var f = PriceBandSheet.Create(sideBySide: false))
            {
                f.AddRange("PriceBandsExtDTO.Name", "$A$2:$A$30");
                // The stock item range reuses the name's cells in column A, and no description
                // range is mapped. Range validation rejects this sheet, so nothing prints and one
                // validation event is shown.
                f.AddRange("PriceBandsDetailDTO.StockItemCode", "$A$2:$A$30");
                f.AddRange("PriceBandsDetailDTO.Price", "$D$2:$D$30");

                f.Excelerator<PriceBandsExcelerator>().PrintPriceBookItemPricesPriceBandsReport();

                Assert.Equal(0, f.Container.Resolve<PriceBandPrint>().Printed);
                Assert.Single(f.User.Shown.OfType<RangeValidationResultsEvent>());
            }
        }
    }
}
