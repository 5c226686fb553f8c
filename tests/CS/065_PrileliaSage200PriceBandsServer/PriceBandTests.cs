/*
 * Drives the price bands server API through a container from StockModule.Build with
 * StandardPriceBandsObjectBindings, in the StockModule.Company collection so tests run one at a
 * time. ListBatch builds a list-layout sheet holding one band, and Download reads a band back by
 * name, yielding an empty list when no band of that name exists, which tests use to prove that
 * nothing was saved. Tests cover saving and reading prices as a list and side by side, seeding
 * from another band, deleting, printing, start and end dates, warnings on re-save, the licence
 * check and validation failures. Save writes its errors onto the DTOs it is given, so tests read
 * ErrorList from the band and its lines as well as from the returned batch.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Prilelia.API.Types.Licence;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.PriceBands;
using Prilelia.Sage200.PriceBands.Server;
using Prilelia.Tests.StockServer;
using Sage.Accounting.Reporting;
using Xunit;

namespace Prilelia.Tests.PriceBandsServer
{
    // The price bands module's server API as its bindings join it, against the demo company.
    [Collection(StockModule.Company)]
    public class PriceBandTests
    {
        // A sheet in the single list layout: one band and its item prices.
        private static PriceBandsBaseDTO ListBatch(string name, string currency, params (string code, decimal price)[] prices)
        {
            // The band and every price line take SourceId 1; a null currency is what the tests
            // send for a band in the default currency.
            var band = new PriceBandsExtDTO { Name = name, Description = "Test band", Currency = currency, SourceId = 1 };
            foreach (var (code, price) in prices)
                band.PriceBandDetailList.Add(new PriceBandsDetailDTO { StockItemCode = code, Price = price, SourceId = 1 });
            // AsList is the single list layout; side-by-side sheets use MainPriceBand instead of
            // PriceBandDetailList.
            var batch = new PriceBandsBaseDTO { PriceBandType = PriceBandType.AsList };
            batch.PriceBandDetailList.Add(band);
            return batch;
        }

        /// <summary>
        /// Asks for every item of the named band; the null leaves the third download parameter
        /// unset.
        /// </summary>
        private static List<PriceBandsDTO> Download(IPriceBandsAPI api, string name) =>
            api.GetPriceBandByParameters(new PriceBandsDataServiceArgs(new PriceBandDownloadParameters(name, PriceBandDownloadType.ALL, null), null));

        [Fact]
        public void SavedBandPricesDownloadAsAListAndSideBySide()
        {
            using (var container = StockModule.Build(new StandardPriceBandsObjectBindings()))
            {
                var api = StockModule.Api<IPriceBandsAPI>(container);
                var name = StockModule.Unique("Band ");

                var saved = api.Save(ListBatch(name, null, ("WIDGET", 8.5m), ("BOLT", 0.08m)));

                Assert.Empty(saved.ErrorList);
                // Single asserts that exactly one band of the new name exists.
                var list = Download(api, name).Single();
                // A new universal band holds every item: those on the sheet at their price, the
                // others at their standard price.
                var prices = list.PriceBandDetailList.ToDictionary(d => d.StockItemCode);
                Assert.Equal(8.5m, prices["WIDGET"].Price);
                Assert.Equal(0.08m, prices["BOLT"].Price);
                Assert.False(prices["BOLT"].UseStandardPrice);
                // GADGET is not on the sheet, so it takes its standard price.
                Assert.True(prices["GADGET"].UseStandardPrice);
                // Seeded from the Trade band, which prices WIDGET alone: GADGET does not take
                // WIDGET's trade price.
                var seeded = ListBatch(StockModule.Unique("Band "), null, ("BOLT", 0.08m));
                // Asks the save to seed the band's starting prices from the Trade band before the
                // sheet's own prices are applied.
                seeded.PriceBandDetailList[0].SetStartingPrices = "CopyPrices";
                seeded.PriceBandDetailList[0].PricesFromPriceBand = "Trade";
                Assert.Empty(api.Save(seeded).ErrorList);
                var copied = Download(api, seeded.PriceBandDetailList[0].Name).Single().PriceBandDetailList.ToDictionary(d => d.StockItemCode);
                // WIDGET is not on the sheet, so its 9 can only come from the Trade band.
                Assert.Equal(9m, copied["WIDGET"].Price);
                Assert.NotEqual(9m, copied["GADGET"].Price);
                // Side by side: the bands of one item next to each other.
                var sideBySide = new PriceBandsBaseDTO { PriceBandType = PriceBandType.SideBySide };
                foreach (var band in new[] { "Standard", name })
                {
                    var column = new PriceBandsDTO { Name = band };
                    column.PriceBandDetailList.Add(new PriceBandsDetailDTO { StockItemCode = "WIDGET" });
                    sideBySide.MainPriceBand.PriceBands.Add(column);
                }
                api.PopulatePriceBandsDetails(sideBySide);
                Assert.Equal(new decimal?[] { 10m, 8.5m }, sideBySide.MainPriceBand.PriceBands.Select(b => b.PriceBandDetailList.Single().Price));
                // A column with no items does not stop the columns after it being filled.
                var afterEmpty = new PriceBandsBaseDTO { PriceBandType = PriceBandType.SideBySide };
                // The Trade column has no detail lines at all.
                afterEmpty.MainPriceBand.PriceBands.Add(new PriceBandsDTO { Name = "Trade" });
                // Reuses the new band's column object from the side-by-side sheet; its price is
                // cleared so that the check after the call proves it was filled again.
                afterEmpty.MainPriceBand.PriceBands.Add(sideBySide.MainPriceBand.PriceBands[1]);
                afterEmpty.MainPriceBand.PriceBands[1].PriceBandDetailList.Single().Price = null;
                api.PopulatePriceBandsDetails(afterEmpty);
                Assert.Equal(8.5m, afterEmpty.MainPriceBand.PriceBands[1].PriceBandDetailList.Single().Price);
            }
        }

        [Fact]
        public void DeleteRemovesABandButNotTheStandardOne()
        {
            using (var container = StockModule.Build(new StandardPriceBandsObjectBindings()))
            {
                var api = StockModule.Api<IPriceBandsAPI>(container);
                var name = StockModule.Unique("Band ");
                Assert.Empty(api.Save(ListBatch(name, null, ("WIDGET", 8.5m))).ErrorList);

                // Delete answers one result per parameter, so Single here takes each call's only
                // result.
                var deleted = api.Delete(new List<PriceBandDeleteParameter> { new PriceBandDeleteParameter { Name = name } }).Single();
                var standard = api.Delete(new List<PriceBandDeleteParameter> { new PriceBandDeleteParameter { Name = "Standard" } }).Single();

                Assert.True(deleted.IsDeleted);
                // A batch with a failing band deletes nothing, and says so for every band.
                var kept = StockModule.Unique("Band ");
                Assert.Empty(api.Save(ListBatch(kept, null, ("WIDGET", 8.5m))).ErrorList);
                // The Standard band fails, so kept must survive even though it alone could be
                // deleted.
                var batch = api.Delete(new List<PriceBandDeleteParameter> { new PriceBandDeleteParameter { Name = kept }, new PriceBandDeleteParameter { Name = "Standard" } });
                Assert.False(batch[0].IsDeleted);
                Assert.Single(Download(api, kept));
                // The band deleted on its own is gone.
                Assert.Empty(Download(api, name));
                Assert.False(standard.IsDeleted);
                Assert.Equal("The standard price band cannot be deleted.", standard.ErrorMessage);
                Assert.Single(Download(api, "Standard"));
            }
        }

        [Fact]
        public void PrintWritesThePriceBandReportForTheChosenBands()
        {
            using (var container = StockModule.Build(new StandardPriceBandsObjectBindings()))
            {
                var api = StockModule.Api<IPriceBandsAPI>(container);

                // The band ids, as the item print (026) turns the names on the sheet into them.
                var ids = api.GetPriceBandsForCodes(new PriceBandsDataServiceArgs(new List<string> { "Trade" }, true)).Select(b => b.Id.ToString()).ToList();

                // The report path is relative, with a subfolder; Print answers true once the
                // report has been written.
                Assert.True(api.Print(ids, @"pricebook\Price Book Item Prices and Price Bands.report"));

                // The written report must hold Trade's entry and no entry for Standard, as only
                // Trade's id was passed.
                var report = File.ReadAllText(Report.LastFile);
                Assert.Contains("PriceBand = 2", report);
                Assert.Contains("Name=Trade", report);
                Assert.DoesNotContain("Name=Standard", report);
            }
        }

        [Fact]
        public void ABandWithAStartDateAndNoEndDateIsSavedOpenEnded()
        {
            using (var container = StockModule.Build(new StandardPriceBandsObjectBindings()))
            {
                var api = StockModule.Api<IPriceBandsAPI>(container);
                var name = StockModule.Unique("Band ");
                var batch = ListBatch(name, null, ("WIDGET", 8.5m));
                // No end date is carried as DateTime.MinValue.
                batch.PriceBandDetailList[0].StartDate = DateTime.Today.AddDays(2);
                batch.PriceBandDetailList[0].EndDate = DateTime.MinValue;
                // Collects batch-level and band-level message ids; both must be empty.
                Assert.Empty(api.Save(batch).ErrorList.Concat(batch.PriceBandDetailList[0].ErrorList).Select(e => e.MessageId));
                var saved = Download(api, name).Single();
                Assert.Equal(DateTime.Today.AddDays(2), saved.StartDate);
                // The MinValue sent as end date comes back as no end date.
                Assert.Null(saved.EndDate);
            }
        }

        // A band may start today, and is saved again with its start date once that date has gone by.
        [Fact]
        public void ABandStartingTodayIsSavedAndLaterSavedAgainWithItsStartDate()
        {
            using (var container = StockModule.Build(new StandardPriceBandsObjectBindings()))
            {
                var api = StockModule.Api<IPriceBandsAPI>(container);
                var name = StockModule.Unique("Band ");
                // Message ids of the batch and of its only band, read after a save has written
                // them.
                string[] Errors(PriceBandsBaseDTO batch) => batch.ErrorList.Concat(batch.PriceBandDetailList[0].ErrorList).Select(e => e.MessageId).ToArray();
                var first = ListBatch(name, null, ("WIDGET", 8.5m));
                first.PriceBandDetailList[0].StartDate = DateTime.Today;
                api.Save(first);
                Assert.Empty(Errors(first));
                // Reaches past the API to the Sage price band and moves its start a month back, so
                // the start date is now in the past.
                var band = new Sage.Accounting.PriceBook.PriceBands().Cast<Sage.Accounting.PriceBook.PriceBand>().Single(b => b.Name == name);
                band.ActiveDateTimeFrom = DateTime.Today.AddMonths(-1);
                band.Update();

                // Re-sent as downloaded, with the existing list updated.
                var again = ListBatch(name, null, ("WIDGET", 7.5m));
                // The back-dated start as downloaded, so the band is re-sent unchanged apart from
                // WIDGET's price.
                again.PriceBandDetailList[0].StartDate = Download(api, name).Single().StartDate;
                // This save only raises a warning on the band; choosing its Update option and
                // listing it in IgnoreWarnings lets the second save go through.
                api.Save(again);
                var warning = again.PriceBandDetailList[0].ErrorList.OfType<Prilelia.DTO.Base.WarningMessageDTO>().Single();
                warning.SelectedOption = warning.OptionList.Single(o => o.Id == "Update");
                again.PriceBandDetailList[0].IgnoreWarnings.Add(warning);
                api.Save(again);
                // WIDGET now holds the 7.5 of the re-sent sheet.
                Assert.Equal(7.5m, Download(api, name).Single().PriceBandDetailList.Single(d => d.StockItemCode == "WIDGET").Price);
            }
        }

        [Fact]
        public void UnlicensedSaveIsRefused()
        {
            // The licence summary says unlicensed, so any save must be refused.
            var licence = new StockLicence { Summary = new LicenceDataDTO { IsLicenced = false } };
            using (var container = StockModule.Build(new StandardPriceBandsObjectBindings(), licence))
            {
                var api = StockModule.Api<IPriceBandsAPI>(container);
                var name = StockModule.Unique("Band ");

                var ex = Assert.Throws<LicenceException>(() => api.Save(ListBatch(name, null, ("WIDGET", 8.5m))));

                Assert.Equal("ES200PRBSTPR Error: Product not licenced", ex.Message);
                // The refused save created no band.
                Assert.Empty(Download(api, name));
            }
        }

        [Fact]
        public void InvalidBandsAndPricesComeBackWithTheirFailureAndAreNotSaved()
        {
            using (var container = StockModule.Build(new StandardPriceBandsObjectBindings()))
            {
                var api = StockModule.Api<IPriceBandsAPI>(container);

                // Saves one sheet, asserts that its band was not saved, and joins the band's and
                // its lines' distinct errors with " | ".
                string Failure(PriceBandsBaseDTO batch)
                {
                    var band = batch.PriceBandDetailList.Single();
                    api.Save(batch);
                    Assert.Empty(Download(api, band.Name));
                    return string.Join(" | ", band.ErrorList.Concat(band.PriceBandDetailList.SelectMany(d => d.ErrorList)).Distinct().Select(e => e.MessageId + ": " + e.Description));
                }

                // An unknown currency fails the band and nothing else.
                Assert.Equal("PriceBandValidator.InvalidCurrency: Invalid Currency", Failure(ListBatch(StockModule.Unique("Band "), "Doubloon", ("WIDGET", 1m))));
                // An unknown item code fails its price line.
                Assert.Equal("PriceBandStockItemPriceValidator.InvalidStockItem: Invalid Stock Item or references a Kit Item", Failure(ListBatch(StockModule.Unique("Band "), null, ("NOSUCHITEM", 1m))));
            }
        }
    }
}
