using System;
using System.Collections.Generic;
using Autofac;
using Autofac.Core;
using Autofac.Events;
using Prilelia.API.Types.Core;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Types;

namespace Prilelia.Tests.StockServer
{
    // The one double: the licence check that the program hands to every business API.
    public class StockLicence : ILicenceCheck
    {
        public LicenceDataDTO Summary { get; set; } = new LicenceDataDTO { IsLicenced = true, LicenceType = LicenceType.Standard };
        public List<string> AskedFor { get; } = new List<string>();

        public LicenceDataDTO GetLicenceSummary(string productCode)
        {
            AskedFor.Add(productCode);
            return Summary;
        }

        public LicenceType LicenceType => LicenceType.Standard;
    }

    // A stock-side module's server scope as the add-in and the module's factory in 035 join it:
    // the shell's eventing and cache, the licence check of the client bindings, then the module's
    // server bindings; the session logged in to the demo company. Tests that post run in one
    // collection, one after another, and post only under codes unique to the run.
    public static class StockModule
    {
        public const string Company = "Sage 200 company";

        public static IContainer Build(Module serverBindings, StockLicence licence = null)
        {
            var builder = new ContainerBuilder();
            builder.RegisterEventing();
            builder.Register(_ => new CacheManager()).SingleInstance().As<IHandleEvent<CompanyChangedEvent>>().As<ICacheManager>();
            builder.RegisterInstance(licence ?? new StockLicence()).As<ILicenceCheck>();
            builder.RegisterModule(serverBindings);
            var container = builder.Build();
            var application = container.Resolve<ISageApplication>();
            application.Connect();
            application.SetActiveCompany("Prilelia Demo Ltd");
            return container;
        }

        // The module's API as the client's S200ExceleratorBase receives it: flagged as the
        // Excelerator product, which asks for its STPR product codes.
        public static T Api<T>(IContainer container, params Parameter[] parameters)
        {
            var api = container.Resolve<T>(parameters);
            if (api is ILicencingAPI licencing) licencing.IsExcelerator = true;
            return api;
        }

        public static StockBaseDto Batch(params StockDto[] items)
        {
            var batch = new StockBaseDto();
            var row = 1;
            foreach (var item in items)
            {
                item.SourceId = row++;
                batch.StockList.Add(item);
            }
            return batch;
        }

        // A new item as a sheet row gives it: a unit, a location with a bin and a supplier.
        public static StockDto NewItem(string code, string warehouse = "Home")
        {
            var item = new StockDto { Code = code, Name = "Test item", ProductGroupCode = "FIN", StockUnit = "Box", Locations = new LocationList() };
            var location = new LocationStockDto { Warehouse = warehouse, MinimumLevel = 2, MaximumLevel = 40, BinItems = new BinList() };
            location.BinItems.Add(new BinDTO { Bin = "B1" });
            item.Locations.Add(location);
            item.Supplier1.AccountReference = "SUP001";
            item.Supplier1.SupplierStockCode = "SD-" + code;
            item.Supplier1.UsualOrderQuantity = 12;
            return item;
        }

        public static string Unique(string prefix) => prefix + Guid.NewGuid().ToString("N").Substring(0, 8).ToUpperInvariant();
    }
}
