using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Services.SupplierPriceList;
using Prilelia.Excelerator.Sage200.SupplierPriceList;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PriceList;
using Prilelia.Sage200.Finance.Types.PriceList;
using Prilelia.Tests.Sage200Traders;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.Stock;
using Xunit;

namespace Prilelia.Tests.Sage200Clients
{
    // The supplier price list module (038) as SupplierPriceListObjectBindings joins it, over its
    // server (075). Its Excelerator takes 015's suppliers browse, a WPF window that does not load
    // here (nor does the delete dialog), so these tests run the objects below it: the sheet as the
    // module's service checks and loads it, handed to the API as a save does.
    [Collection("Sage 200 company")]
    public class PriceListModuleTests
    {
        private static void PriceListObjects(ContainerBuilder builder)
        {
            builder.RegisterAggregateService<IS200ExceleratorBaseServiceAggregate>();
            builder.RegisterType<SupplierPriceListOptionsService>().As<IOptionsConfigurationService>().InstancePerLifetimeScope();
            builder.RegisterType<SupplierPriceListExceleratorService>().As<ExceleratorServicesBase>().PropertiesAutowired();
            builder.Register(c =>
            {
                var sageApp = c.Resolve<ISageApplication>();
                return new SuppliersPriceListExcelMetadataSource(c.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
            }).As<IExcelMetaDataSource>();
            builder.RegisterType<SupplierPriceListItemPrint>().As<IItemPrint>();
        }

        private static ModuleSheet Sheet()
        {
            var sheet = new ModuleSheet(PriceListObjects, new Prilelia.Sage200.SupplierPriceList.Server.StandardObjectBindings());
            sheet.AddRange("SupplierPriceListDTO.AccountReference", "$A$2:$A$4");
            sheet.AddRange("StockItemSupplierDTO.StockItemCode", "$B$2:$B$4");
            sheet.AddRange("StockItemSupplierDTO.ListPrice", "$C$2:$C$4");
            sheet.AddRange("StockItemSupplierDTO.UsualOrderQuantity", "$D$2:$D$4");
            return sheet;
        }

        // The module's API as S200ExceleratorBase hands it on: flagged as the Excelerator product.
        private static ISupplierPriceListAPI Api(ModuleSheet f)
        {
            var api = f.Module<ISupplierPriceListAPI>();
            ((ILicencingAPI)api).IsExcelerator = true;
            return api;
        }

        // A supplier and stock items of its own for each test; the supplier supplies the first item
        // at 4.50.
        private static (string supplier, string[] items) NewSupplierAndItems(int items)
        {
            var supplier = SupplierFactory.Factory.CreateNew();
            supplier.Reference = TraderModule.NewReference('L');
            supplier.Name = "Listed Supplies Ltd";
            supplier.Update();
            var codes = new string[items];
            for (var i = 0; i < items; i++)
            {
                var item = new StockItem { Code = TraderModule.NewReference('I'), Name = "Listed item " + i };
                item.Update();
                codes[i] = item.Code;
            }
            new StockItemSupplier { Supplier = supplier, Item = new StockItems()[codes[0]], ListPrice = 4.5m }.Update();
            return (supplier.Reference, codes);
        }

        // The module's service checks the sheet's ranges, loads it and hands it to the API's save.
        private static Prilelia.DTO.Base.MainBusinessDTO Save(ModuleSheet f)
        {
            var api = Api(f);
            var (issues, _, result) = f.Module<ExceleratorServicesBase>().Save(api.Save, null, () => true, null, null);
            Assert.Empty(issues ?? new List<Prilelia.DTO.Base.ErrorMessageDTO>());
            return result;
        }

        private static List<StockItemSupplierDTO> Lines(ModuleSheet f, string supplier) =>
            Api(f).GetSupplierStockItems(new SupplierStockItemsFetchDTO { AccountReference = supplier }).StockItemSupplierList.ToList();

        [Fact]
        public void Save_AmendsTheSheetsLinesAndAddsNewOnes()
        {
            using (var f = Sheet())
            {
                var (supplier, items) = NewSupplierAndItems(2);
                f.Set("A2", supplier); f.Set("B2", items[0]); f.Set("C2", 6.25);
                f.Set("B3", items[1]); f.Set("D3", 12);

                var saved = Save(f);

                Assert.Empty(saved.ErrorList);
                var lines = Lines(f, supplier);
                Assert.Equal(6.25m, lines.Single(l => l.StockItemCode == items[0]).ListPrice.Value);
                Assert.Equal(12m, lines.Single(l => l.StockItemCode == items[1]).UsualOrderQuantity.Value);
            }
        }

        // A harmless mistake comes back against its row, and none of the price list is saved.
        [Fact]
        public void Save_AnUnknownStockItem_IsReportedAgainstItsRow()
        {
            using (var f = Sheet())
            {
                var (supplier, items) = NewSupplierAndItems(1);
                f.Set("A2", supplier); f.Set("B2", items[0]); f.Set("C2", 9);
                f.Set("B3", "NOSUCHITEM");

                var saved = Save(f);

                var error = Assert.Single(saved.ErrorList);
                Assert.Equal("PriceListStockCodeValidator.InvalidStockCode", error.MessageId);
                Assert.Equal(2, Convert.ToInt32(error.SourceId));
                Assert.Equal(4.5m, Lines(f, supplier).Single().ListPrice.Value);
            }
        }
    }
}
