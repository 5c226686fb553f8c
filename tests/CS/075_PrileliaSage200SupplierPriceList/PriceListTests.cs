/*
 * Tests the supplier price list API: the links between a supplier and the stock items it supplies,
 * with their prices, codes and lead times. Each test first creates its own supplier and items
 * directly through the accounting objects in NewSupplierAndItems, so setup does not depend on the
 * API or its licence. The API is then driven through Save, Delete and GetSupplierStockItems. Batch
 * wraps lines in one supplier's price list and numbers them from 1, and Lines reads back every
 * line the supplier has.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Licence;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PriceList;
using Prilelia.Sage200.Finance.Types.PriceList;
using Prilelia.Sage200.SupplierPriceList.Server;
using Prilelia.Tests.Sage200Traders;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.Stock;
using Xunit;

namespace Prilelia.Tests.SupplierPriceListServer
{
    // The supplier price list module as 035's SupplierPriceList factory registers it
    // (StandardObjectBindings), against the stand-in's demo company.
    [Collection("Sage 200 company")]
    public class PriceListTests
    {
        // A supplier and stock items of their own for each test, so that runs repeat; the supplier
        // supplies the first item at the list price given.
        private static (string supplier, string[] items) NewSupplierAndItems(int items, decimal listPrice)
        {
            var supplier = SupplierFactory.Factory.CreateNew();
            supplier.Reference = TraderModule.NewReference('L');
            supplier.Name = "Listed Supplies Ltd";
            // The supplier and each item are written with Update as soon as they are built, so the
            // link below can look the first item up by code.
            supplier.Update();
            var codes = new string[items];
            for (var i = 0; i < items; i++)
            {
                var item = new StockItem { Code = TraderModule.NewReference('I'), Name = "Listed item " + i };
                item.Update();
                codes[i] = item.Code;
            }
            // Only the first item is linked, at listPrice and with supplier stock code "LS-" plus
            // its code. A call with items of 0 would fail here on codes[0].
            new StockItemSupplier { Supplier = supplier, Item = new StockItems()[codes[0]], ListPrice = listPrice, SupplierStockCode = "LS-" + codes[0] }.Update();
            return (supplier.Reference, codes);
        }

        private static SupplierPriceListBaseDTO Batch(string supplier, params StockItemSupplierDTO[] lines)
        {
            // The price list itself is SourceId 1. Each line's SourceId is overwritten with its
            // position, so the first line is also 1.
            var priceList = new SupplierPriceListDTO { AccountReference = supplier, SourceId = 1 };
            var row = 1;
            foreach (var line in lines)
            {
                line.SourceId = row++;
                priceList.StockItemSupplierList.Add(line);
            }
            var batch = new SupplierPriceListBaseDTO();
            batch.SuppliersPriceList.Add(priceList);
            return batch;
        }

        private static List<StockItemSupplierDTO> Lines(ISupplierPriceListAPI api, string supplier) =>
            api.GetSupplierStockItems(new SupplierStockItemsFetchDTO { AccountReference = supplier }).StockItemSupplierList.ToList();

        [Fact]
        public void TheSheetsStockItemsOrAllItemsOfASupplierAreDownloaded()
        {
            using (var container = TraderModule.Build(new StandardObjectBindings()))
            {
                var api = container.Resolve<ISupplierPriceListAPI>();
                var (supplier, items) = NewSupplierAndItems(2, 4.5m);
                // A second link, for the second item at 7, is added outside the API so the full
                // download has two lines.
                new StockItemSupplier { Supplier = new Suppliers().Single(s => s.Reference == supplier), Item = new StockItems()[items[1]], ListPrice = 7m }.Update();

                // Fetches by the supplier stock code given to the first item. SourceIds 3 and 4
                // are unlike any that Batch would give, so the assertions show they are carried
                // back on the result and on its line.
                var onSheet = api.GetSupplierStockItems(new[] { new SupplierStockItemsFetchDTO
                {
                    AccountReference = supplier, SourceId = 3,
                    StockOrSupplierStockCodes = { new StockItemFetchDTO { StockCode = "LS-" + items[0], SourceId = 4 } }
                } }.ToList()).Single();
                var all = Lines(api, supplier);

                Assert.Equal(3, Convert.ToInt32(onSheet.SourceId));
                var line = Assert.Single(onSheet.StockItemSupplierList);
                Assert.Equal((items[0], 4.5m, 4), (line.StockItemCode, line.ListPrice.Value, Convert.ToInt32(line.SourceId)));
                // Formatting with "0.##" prints 4.50 as 4.5 and 7.00 as 7. Both lists are sorted,
                // so the order of return does not matter.
                Assert.Equal(new[] { items[0] + " 4.5", items[1] + " 7" }.OrderBy(s => s), all.Select(l => l.StockItemCode + " " + l.ListPrice.Value.ToString("0.##")).OrderBy(s => s));
            }
        }

        [Fact]
        public void SavingAmendsALineAndAddsALineForAnotherItem()
        {
            using (var container = TraderModule.Build(new StandardObjectBindings()))
            {
                var api = container.Resolve<ISupplierPriceListAPI>();
                var (supplier, items) = NewSupplierAndItems(2, 4.5m);

                // Row 1 amends the existing link's price. Row 2 adds a link for the second item,
                // which had none.
                var saved = api.Save(Batch(supplier,
                    new StockItemSupplierDTO { StockItemCode = items[0], ListPrice = 6.25m, PriceSource = "List Price" },
                    new StockItemSupplierDTO { StockItemCode = items[1], SupplierStockCode = "NEW-1", LeadTime = 3, LeadTimeUnit = "Weeks", UsualOrderQuantity = 12 }));

                Assert.Empty(saved.ErrorList);
                var lines = Lines(api, supplier);
                var amended = lines.Single(l => l.StockItemCode == items[0]);
                var added = lines.Single(l => l.StockItemCode == items[1]);
                // The PriceSource sent as "List Price" is read back as "ListPrice".
                Assert.Equal((6.25m, "ListPrice"), (amended.ListPrice.Value, amended.PriceSource));
                Assert.Equal(("NEW-1", 3m, "Weeks", 12m), (added.SupplierStockCode, added.LeadTime.Value, added.LeadTimeUnit, added.UsualOrderQuantity.Value));
            }
        }

        [Fact]
        public void DeletingRemovesTheLineEvenWhenTheSupplierIsTheItemsLastOne()
        {
            using (var container = TraderModule.Build(new StandardObjectBindings()))
            {
                var api = container.Resolve<ISupplierPriceListAPI>();
                // With one new item, this supplier is that item's only supplier.
                var (supplier, items) = NewSupplierAndItems(1, 4.5m);

                // Delete returns one bool for the whole request rather than a result per line.
                var deleted = api.Delete(new SupplierStockItemsFetchDTO { AccountReference = supplier, StockOrSupplierStockCodes = { new StockItemFetchDTO { StockCode = items[0] } } });

                Assert.True(deleted);
                Assert.Empty(Lines(api, supplier));
            }
        }

        // A failing line comes back with its own row number, and none of the price list is saved.
        [Fact]
        public void AFailingLineIsReportedAgainstItsRowAndNothingIsSaved()
        {
            using (var container = TraderModule.Build(new StandardObjectBindings()))
            {
                var api = container.Resolve<ISupplierPriceListAPI>();
                var (supplier, items) = NewSupplierAndItems(1, 4.5m);
                var cases = new[]
                {
                    (new StockItemSupplierDTO { StockItemCode = "NOSUCHITEM" }, "PriceListStockCodeValidator.InvalidStockCode"),
                    (new StockItemSupplierDTO { StockItemCode = items[0], UsualOrderQuantity = 5, MinimumOrderQuantity = 10 }, "UsualOrderQuantityException"),
                    (new StockItemSupplierDTO { StockItemCode = items[0], LeadTimeUnit = "Fortnights" }, "StockItemValidator.InvalidLeadTimeUnit"),
                };
                // Row 1 is a valid change of the first item's price to 9, and the bad line is row
                // 2. Exactly one error must name row 2. The price still being 4.5 afterwards shows
                // the valid line was not saved either.
                foreach (var (bad, messageId) in cases)
                {
                    var result = api.Save(Batch(supplier, new StockItemSupplierDTO { StockItemCode = items[0], ListPrice = 9m }, bad));

                    var error = Assert.Single(result.ErrorList);
                    Assert.Equal(messageId, error.MessageId);
                    Assert.Equal(2, Convert.ToInt32(error.SourceId));
                    Assert.False(string.IsNullOrEmpty(error.Description));
                    Assert.Equal(4.5m, Lines(api, supplier).Single().ListPrice.Value);
                }

                // An unknown supplier is reported by the supplier check, even though its one line
                // names a real item.
                var unknownSupplier = api.Save(Batch("NOSUCH01", new StockItemSupplierDTO { StockItemCode = items[0] }));
                Assert.Equal("PriceListSupplierValidator.InvalidSupplier", Assert.Single(unknownSupplier.ErrorList).MessageId);

                // A failing line of one supplier does not stop the next supplier's lines being checked.
                var twoSuppliers = Batch(supplier, new StockItemSupplierDTO { StockItemCode = "NOSUCHITEM" });
                // The second supplier comes from a fresh setup. Its price list is SourceId 2 and
                // its line SourceId 3, so errors at 1 and 3 are the two suppliers' lines.
                var next = new SupplierPriceListDTO { AccountReference = NewSupplierAndItems(1, 4.5m).supplier, SourceId = 2 };
                next.StockItemSupplierList.Add(new StockItemSupplierDTO { StockItemCode = "NOSUCHITEM", SourceId = 3 });
                twoSuppliers.SuppliersPriceList.Add(next);
                Assert.Equal(new[] { 1, 3 }, api.Save(twoSuppliers).ErrorList.Select(e => Convert.ToInt32(e.SourceId)).OrderBy(i => i));
            }
        }

        [Fact]
        public void AnUnlicensedSaveOrDeleteIsRefused()
        {
            var licence = new TraderLicence { Licenced = false };
            using (var container = TraderModule.Build(new StandardObjectBindings(), licence))
            {
                var api = container.Resolve<ISupplierPriceListAPI>();
                ((ILicencingAPI)api).IsExcelerator = true;
                // Setup goes straight to the accounting objects, so it still works while the
                // licence is refused.
                var (supplier, items) = NewSupplierAndItems(1, 4.5m);

                var save = Assert.Throws<LicenceException>(() => api.Save(Batch(supplier, new StockItemSupplierDTO { StockItemCode = items[0], ListPrice = 9m })));
                // Delete is refused as well as Save. The price still being 4.5 below shows neither
                // call wrote anything.
                Assert.Throws<LicenceException>(() => api.Delete(new SupplierStockItemsFetchDTO { AccountReference = supplier, StockOrSupplierStockCodes = { new StockItemFetchDTO { StockCode = items[0] } } }));

                Assert.Equal("ES200SPLSTPR Error: Product not licenced", save.Message);
                Assert.Equal(4.5m, Lines(api, supplier).Single().ListPrice.Value);
            }
        }
    }
}
