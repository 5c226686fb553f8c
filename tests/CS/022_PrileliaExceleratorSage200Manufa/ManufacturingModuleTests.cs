/*
 * Runs the stock Excelerator's manufacturing columns end to end against the company the
 * StockModule.Company collection shares. Each test builds a sheet through Sheet, fills rows with
 * ItemRow, runs SaveBatch, DownloadStockItem or ValidateBatch, then checks either the
 * manufacturing API or the cells. The constructor adds whichever of the Bills of Materials and
 * Manufacturing ledger numbers the active company lacks and records them. Dispose removes only
 * those and saves the data store, so a company that already ran either module keeps it. xUnit does
 * not run tests of one collection in parallel, so the company's module list is never changed by
 * two tests at once.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Services;
using Prilelia.Excelerator.Sage200.Services.Manufacturing;
using Prilelia.Excelerator.Sage200.Services.Stock;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Manufacturing.Server;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Tests.Sage200Client;
using Prilelia.Tests.StockClient;
using Prilelia.Tests.StockServer;
using Xunit;
using StockExcelerator = Prilelia.Excelerator.Sage200.Stock.Excelerator;

namespace Prilelia.Tests.ManufacturingClient
{
    // The manufacturing fields on the stock module as 022's ManufacturingObjectBindings and 061's
    // server bindings join them (less the pick lists), in a company that runs Bills of Materials
    // and Manufacturing: the stand-in keeps those module switches in its own data.
    [Collection(StockModule.Company)]
    public class ManufacturingModuleTests : IDisposable
    {
        /// <summary>
        /// The DataStore type is reached by reflection, through the assembly that holds
        /// PersistentObject.
        /// </summary>
        private static readonly Type Store = typeof(Sage.ObjectStore.PersistentObject).Assembly.GetType("Sage.ObjectStore.DataStore");
        /// <summary>
        /// Cast to int because the company's module list holds plain ints.
        /// </summary>
        private static readonly int[] Needed = { (int)Sage.Accounting.LedgerNumberEnum.BillOfMaterials, (int)Sage.Accounting.LedgerNumberEnum.Manufacturing };
        /// <summary>
        /// Only the ledger numbers this instance added, so Dispose takes back nothing the company
        /// had before.
        /// </summary>
        private readonly List<int> _switched;

        /// <summary>
        /// Active is read with a null target, so it is a static property; Modules is a public field
        /// of the company it returns. The list comes back as a reference, so adding to or removing
        /// from it changes the company's own data.
        /// </summary>
        private static List<int> Modules()
        {
            var company = Store.GetProperty("Active").GetValue(null);
            return (List<int>)company.GetType().GetField("Modules").GetValue(company);
        }

        public ManufacturingModuleTests()
        {
            // Except drops numbers already present: if the list already holds BillOfMaterials,
            // _switched holds only Manufacturing.
            _switched = Needed.Except(Modules()).ToList();
            Modules().AddRange(_switched);
        }

        public void Dispose()
        {
            // RemoveAll takes out every occurrence of an added number, and keeps numbers that were
            // there before the test.
            Modules().RemoveAll(_switched.Contains);
            // Invoke(null, null) calls the static, parameterless Save, which persists the restored
            // list.
            Store.GetMethod("Save").Invoke(null, null);
        }

        /// <summary>
        /// Columns A to L of rows 2 to 4 are named "Type.Property". The ManufacturingDTO paths
        /// reach the nested manufacturing DTO of the stock item.
        /// </summary>
        private static ClientModule Sheet()
        {
            var f = new ClientModule(new StandardObjectBindings(), builder =>
            {
                builder.RegisterInstance(new StockOptions()).As<IOptionsConfigurationService>();
                builder.Register(c =>
                {
                    var sageApp = c.Resolve<ISageApplication>();
                    // The Sage application is resolved once here; the lambda reads SageVersion
                    // each time the metadata source asks for it.
                    return new ManufacturingExcelMetaDataSource(c.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
                }).As<IExcelMetaDataSource>();
                // PropertiesAutowired lets Autofac fill the service's settable dependencies as
                // well as its constructor ones.
                builder.RegisterType<StockExceleratorService>().PropertiesAutowired().As<ExceleratorServicesBase>().InstancePerLifetimeScope();
                // Registered as itself too, so a test can resolve the same per-scope picker that
                // IMasterDownloadBrowse gives and fill its Codes.
                builder.RegisterType<StockPicker>().AsSelf().As<IMasterDownloadBrowse>().InstancePerLifetimeScope();
                builder.RegisterInstance(new NoPrint()).As<IItemPrint>();
                // The Standard client's printing service (034), which the manufacturing API takes.
                builder.RegisterType<PrintingService>().As<Prilelia.Sage200.Types.IPrintingService>().SingleInstance();
                // Autofac builds a proxy for the aggregate interface whose members resolve from
                // the container.
                builder.RegisterAggregateService<IS200MasterExceleratorServiceAggregate>();
                builder.RegisterType<StockExcelerator>().Named("Excelerator", typeof(StockExcelerator)).As<ExceleratorBase>().InstancePerLifetimeScope();
            });
            f.AddRange("StockDto.Code", "$A$2:$A$4");
            f.AddRange("StockDto.Name", "$B$2:$B$4");
            f.AddRange("StockDto.ProductGroupCode", "$C$2:$C$4");
            f.AddRange("StockDto.StockUnit", "$D$2:$D$4");
            // Column E takes the row status that ValidateBatch writes back.
            f.AddRange("StockDto.UpdateStatus", "$E$2:$E$4");
            f.AddRange("LocationStockDto.Warehouse", "$F$2:$F$4");
            f.AddRange("BinDTO.Bin", "$G$2:$G$4");
            f.AddRange("StockDto.ManufacturingDTO.Linked", "$H$2:$H$4");
            f.AddRange("StockDto.ManufacturingDTO.MrpReplenishmentRulesType", "$I$2:$I$4");
            f.AddRange("StockDto.ManufacturingDTO.MrpReplenishmentMultipleValue", "$J$2:$J$4");
            f.AddRange("StockDto.ManufacturingDTO.RecommendationLocation", "$K$2:$K$4");
            f.AddRange("StockDto.ManufacturingDTO.DefaultWarehouse", "$L$2:$L$4");
            return f;
        }

        /// <summary>
        /// Fills one item row with fixed name, group FIN, unit Box, warehouse Home, bin B1,
        /// multiple 6 and default warehouse Home. Only the code, linked flag, replenishment rule
        /// and recommendation location vary, and column E is left for the status.
        /// </summary>
        private static void ItemRow(ClientModule f, int row, string code, string linked, string rule, string location)
        {
            f.Set("A" + row, code); f.Set("B" + row, "Made item"); f.Set("C" + row, "FIN"); f.Set("D" + row, "Box");
            f.Set("F" + row, "Home"); f.Set("G" + row, "B1");
            f.Set("H" + row, linked); f.Set("I" + row, rule); f.Set("J" + row, 6); f.Set("K" + row, location); f.Set("L" + row, "Home");
        }

        [Fact]
        public void SaveBatch_CreatesTheItemWithItsManufacturingFields()
        {
            using (var f = Sheet())
            {
                var code = StockModule.Unique("M");
                ItemRow(f, 2, code, "Y", "MultipleOfGivenQty", "Default");

                f.Excelerator<StockExcelerator>().SaveBatch();

                // The item is read back by its code alone; Single fails unless exactly one item
                // comes back.
                var saved = f.Container.Resolve<Prilelia.Sage200.Finance.Types.Stock.IManufacturingAPI>().Downloads(new MasterDataServiceArgs(new List<object> { code })).Single().ManufacturingDTO;
                // One tuple compares all four fields. The multiple 6 written into J returns as 6m,
                // a decimal.
                Assert.Equal(("Y", "MultipleOfGivenQty", 6m, "Default"), (saved.Linked, saved.MrpReplenishmentRulesType, saved.MrpReplenishmentMultipleValue, saved.RecommendationLocation));
            }
        }

        [Fact]
        public void DownloadStockItem_PutsTheItemsManufacturingFieldsOnTheSheet()
        {
            using (var f = Sheet())
            {
                var code = StockModule.Unique("M");
                ItemRow(f, 2, code, "Y", "MultipleOfGivenQty", "Default");
                f.Excelerator<StockExcelerator>().SaveBatch();
                // Blanks every column of row 2, so whatever the download writes cannot be left
                // over from the save.
                foreach (var column in "ABCDEFGHIJKL") f.Set(column + "2", null);
                // The code goes into the picker's Codes in place of a pick made in the browse.
                f.Container.Resolve<StockPicker>().Codes.Add(code);

                f.Excelerator<StockExcelerator>().DownloadStockItem();

                Assert.Equal(new object[] { code, "Y", "MultipleOfGivenQty", "Default" }, new[] { f.Get("A2"), f.Get("H2"), f.Get("I2"), f.Get("K2") });
                // Excel hands numbers back as double, so J2 is compared as 6d.
                Assert.Equal(6d, Convert.ToDouble(f.Get("J2")));
            }
        }

        [Fact]
        public void ValidateBatch_PutsAnInvalidManufacturingFieldOnItsRow()
        {
            using (var f = Sheet())
            {
                ItemRow(f, 2, StockModule.Unique("M"), "Y", "MultipleOfGivenQty", "Default");
                // Row 3 differs from row 2 only in its linked value, X.
                ItemRow(f, 3, StockModule.Unique("M"), "X", "MultipleOfGivenQty", "Default");

                f.Excelerator<StockExcelerator>().ValidateBatch();

                // The valid row only reaches Awaiting, and the invalid row's status cell carries
                // the message.
                Assert.Equal("Awaiting", f.Get("E2"));
                Assert.StartsWith("Invalid linked setting.", (string)f.Get("E3"));
            }
        }
    }
}
