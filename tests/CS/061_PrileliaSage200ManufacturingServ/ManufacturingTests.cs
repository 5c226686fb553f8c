/*
 * Runs the manufacturing server API, built from StandardObjectBindings through StockModule's
 * helpers, against the shared company. The constructor reaches the company's module list by
 * reflection on the DataStore type in the Sage.ObjectStore assembly, and adds Bills of Materials
 * and Manufacturing if they are off. Dispose takes off only what it added and saves the store. The
 * tests resolve IManufacturingAPI with a null printing service, then save and download
 * manufacturing fields, edit only those fields, reject invalid values per row, and refuse a save
 * without a licence.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types.Stock;
using Prilelia.Sage200.Manufacturing.Server;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Tests.StockServer;
using Xunit;

namespace Prilelia.Tests.ManufacturingServer
{
    // The manufacturing module's server API as its bindings join it, against the demo company
    // with the Bills of Materials and Manufacturing modules switched on for the test.
    [Collection(StockModule.Company)]
    public class ManufacturingTests : IDisposable
    {
        // The stand-in keeps the company's module switches in its own data; a test switches on
        // the modules a company that runs Manufacturing has, and off again afterwards.
        private static readonly Type Store = typeof(Sage.ObjectStore.PersistentObject).Assembly.GetType("Sage.ObjectStore.DataStore");
        /// <summary>
        /// Cast to int because the company's module list holds ints.
        /// </summary>
        private static readonly int[] Needed = { (int)Sage.Accounting.LedgerNumberEnum.BillOfMaterials, (int)Sage.Accounting.LedgerNumberEnum.Manufacturing };
        /// <summary>
        /// Only the modules that were off at the start, so modules the company already had stay on
        /// after Dispose.
        /// </summary>
        private readonly List<int> _switched;

        /// <summary>
        /// Reads DataStore's static Active property, then the public Modules field of that company.
        /// The list returned is the company's own list, so changes to it act on the company
        /// directly.
        /// </summary>
        private static List<int> Modules()
        {
            var company = Store.GetProperty("Active").GetValue(null);
            return (List<int>)company.GetType().GetField("Modules").GetValue(company);
        }

        public ManufacturingTests()
        {
            // For example, if Manufacturing is already on, _switched holds Bills of Materials
            // alone.
            _switched = Needed.Except(Modules()).ToList();
            Modules().AddRange(_switched);
        }

        public void Dispose()
        {
            // _switched.Contains serves as the predicate, so any module not added by this test is
            // kept.
            Modules().RemoveAll(_switched.Contains);
            // The static Save takes no arguments. It persists the module list as restored, and
            // runs only here, not in the constructor.
            Store.GetMethod("Save").Invoke(null, null);
        }

        [Fact]
        public void ItemIsSavedWithItsManufacturingFieldsAndDownloaded()
        {
            using (var container = StockModule.Build(new StandardObjectBindings()))
            {
                // The program's printing service is not needed to save.
                var api = StockModule.Api<IManufacturingAPI>(container, new NamedParameter("printingService", null));
                var code = StockModule.Unique("M");
                var item = StockModule.NewItem(code);
                var mrp = item.ManufacturingDTO;
                mrp.Linked = "Y";
                mrp.CanCancelWorksOrders = "Y";
                mrp.MrpReplenishmentRulesType = "MultipleOfGivenQty";
                mrp.MrpReplenishmentMultipleValue = 6;
                mrp.RecommendationLocation = "Default";
                mrp.ReplenishmentLocation = "Demand/Completion";
                mrp.WorksOrderBatchMinQty = 3;
                mrp.DefaultWarehouse = "Home";

                // Save is reached through the IBusinessAPI cast.
                var saved = ((IBusinessAPI)api).Save(StockModule.Batch(item));

                Assert.Empty(saved.ErrorList);
                var download = api.Downloads(new MasterDataServiceArgs(new List<object> { code })).Single().ManufacturingDTO;
                Assert.Equal("Y", download.Linked);
                Assert.Equal("Y", download.CanCancelWorksOrders);
                // This field was never set, and it downloads as "N".
                Assert.Equal("N", download.CanCancelPurchaseOrders);
                Assert.Equal("MultipleOfGivenQty", download.MrpReplenishmentRulesType);
                // The whole-number settings come back as decimals.
                Assert.Equal(6m, download.MrpReplenishmentMultipleValue);
                Assert.Equal("Default", download.RecommendationLocation);
                Assert.Equal("Demand/Completion", download.ReplenishmentLocation);
                Assert.Equal(3m, download.WorksOrderBatchMinQty);
            }
        }

        // An edit of the manufacturing fields alone saves them.
        [Fact]
        public void ManufacturingOnlyEditOfAnExistingItemIsSaved()
        {
            using (var container = StockModule.Build(new StandardObjectBindings()))
            {
                var api = StockModule.Api<IManufacturingAPI>(container, new NamedParameter("printingService", null));
                var code = StockModule.Unique("M");
                var item = StockModule.NewItem(code);
                item.ManufacturingDTO.DefaultWarehouse = "Home";
                ((IBusinessAPI)api).Save(StockModule.Batch(item));
                // The edit carries only the code, name, product group and unit plus two
                // manufacturing fields. It must still be saved, and marked IsSaved.
                var edit = new StockDto { Code = code, Name = item.Name, ProductGroupCode = item.ProductGroupCode, StockUnit = item.StockUnit };
                edit.ManufacturingDTO.DefaultWarehouse = "Home";
                edit.ManufacturingDTO.CanCancelWorksOrders = "Y";

                var saved = ((IBusinessAPI)api).Save(StockModule.Batch(edit));

                Assert.Empty(saved.ErrorList);
                Assert.True(edit.IsSaved);
                Assert.Equal("Y", api.Downloads(new MasterDataServiceArgs(new List<object> { code })).Single().ManufacturingDTO.CanCancelWorksOrders);
            }
        }

        [Fact]
        public void InvalidManufacturingFieldsComeBackOnTheRowAndNothingIsSaved()
        {
            using (var container = StockModule.Build(new StandardObjectBindings()))
            {
                var api = StockModule.Api<IManufacturingAPI>(container, new NamedParameter("printingService", null));
                var item = StockModule.NewItem(StockModule.Unique("M"));
                item.ManufacturingDTO.Linked = "X";
                item.ManufacturingDTO.MrpReplenishmentRulesType = "Sometimes";
                item.ManufacturingDTO.RecommendationLocation = "Garage";
                item.ManufacturingDTO.DefaultWarehouse = "Home";

                ((IBusinessAPI)api).Save(StockModule.Batch(item));

                // The three errors arrive in this order, and all carry SourceId 1, the first and
                // only row of StockModule.Batch.
                Assert.Equal(new[] { "InvalidLinkedValue", "InvalidReplenishmentRule", "InvalidRecommendationLocation" },
                    item.ErrorList.Select(e => e.MessageId));
                Assert.All(item.ErrorList, e => Assert.Equal(1, e.SourceId));
                Assert.StartsWith("Invalid linked setting.", item.ErrorList[0].Description);
                // The download by code is empty, so the invalid item was not saved.
                Assert.Empty(api.Downloads(new MasterDataServiceArgs(new List<object> { item.Code })));
            }
        }

        [Fact]
        public void UnlicensedSaveIsRefused()
        {
            // A refusing StockLicence; the exception has to name the stock module's product code.
            var licence = new StockLicence { Summary = new Prilelia.API.Types.Licence.LicenceDataDTO { IsLicenced = false } };
            using (var container = StockModule.Build(new StandardObjectBindings(), licence))
            {
                var api = StockModule.Api<IManufacturingAPI>(container, new NamedParameter("printingService", null));

                var ex = Assert.Throws<Prilelia.API.Types.Licence.LicenceException>(() => ((IBusinessAPI)api).Save(StockModule.Batch(StockModule.NewItem(StockModule.Unique("M")))));

                Assert.Equal("ES200STMSTPR Error: Product not licenced", ex.Message);
            }
        }
    }
}
