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
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Stock.Server;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Tests.Sage200Client;
using StockExcelerator = Prilelia.Excelerator.Sage200.Stock.Excelerator;

namespace Prilelia.Tests.StockClient
{
    // The stock module's options, kept under the tests' own application name.
    public class StockOptions : StockOptionsService
    {
        protected override string ApplicationName => "Sage200StockTests";
    }

    // The download picker is a window: the user picks the codes a test gives, and the picked
    // stock items (from the module's business API, as the bindings give the stock browse) go to
    // the sheet as the stock browse hands them on.
    public class StockPicker : IMasterDownloadBrowse
    {
        private readonly IStockAPI _api;
        private readonly StockExceleratorService _service;
        public readonly List<string> Codes = new List<string>();

        public StockPicker(IBusinessAPI api, ExceleratorServicesBase service)
        {
            _api = (IStockAPI)api;
            _service = (StockExceleratorService)service;
        }

        public bool DisplayBrowse()
        {
            var picked = _api.Downloads(new MasterDataServiceArgs(Codes.Cast<object>().ToList())).ToList();
            _service.PutStockToSheet(picked, 1, IsDownload);
            return true;
        }

        public string Caption { get; set; }
        public bool IsDownload { get; set; }
        public bool NoDataFound => false;
        public BrowseDataResult BrowseData() => throw new NotSupportedException();
        public bool UseMultiSelection { get; set; }
        public bool IsFastEntry { get; set; }
        public string EnteredValue { get; set; }
        public bool DontFilterIfOneFound { get; set; }
    }

    // The stock module as its bindings (036 StockObjectBindings, 072's server bindings) join it,
    // less the pick lists and the print pickers.
    public static class StockSheet
    {
        public static ClientModule Create() =>
            new ClientModule(new StandardObjectBindings(), builder =>
            {
                builder.RegisterInstance(new StockOptions()).As<IOptionsConfigurationService>();
                builder.Register(c =>
                {
                    var sageApp = c.Resolve<ISageApplication>();
                    return new StockExcelMetadataSource(c.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
                }).As<IExcelMetaDataSource>();
                builder.RegisterType<StockExceleratorService>().PropertiesAutowired().As<ExceleratorServicesBase>().InstancePerLifetimeScope();
                builder.Register(c => new StockRangeStatusValidator(c.Resolve<ISpreadsheetIO>(), c.Resolve<IReadonlyRangeGroupStatusCache>(), c.Resolve<IExcelMetaDataCache>())).As<RangeStatusValidator>();
                builder.RegisterType<StockPicker>().AsSelf().As<IMasterDownloadBrowse>().InstancePerLifetimeScope();
                builder.RegisterInstance(new NoPrint()).As<IItemPrint>();
                builder.RegisterAggregateService<IS200MasterExceleratorServiceAggregate>();
                builder.RegisterType<StockExcelerator>().Named("Excelerator", typeof(StockExcelerator)).As<ExceleratorBase>().InstancePerLifetimeScope();
            });

        // A sheet of three items with a unit, a warehouse and bin, and a supplier.
        public static ClientModule ItemSheet()
        {
            var f = Create();
            f.AddRange("StockDto.Code", "$A$2:$A$10");
            f.AddRange("StockDto.Name", "$B$2:$B$10");
            f.AddRange("StockDto.ProductGroupCode", "$C$2:$C$10");
            f.AddRange("StockDto.StockUnit", "$D$2:$D$10");
            f.AddRange("StockDto.UpdateStatus", "$E$2:$E$10");
            f.AddRange("LocationStockDto.Warehouse", "$F$2:$F$10");
            f.AddRange("LocationStockDto.MaximumLevel", "$G$2:$G$10");
            f.AddRange("BinDTO.Bin", "$H$2:$H$10");
            f.AddRange("StockDto.Supplier1.AccountReference", "$I$2:$I$10");
            f.AddRange("StockDto.Supplier1.SupplierStockCode", "$J$2:$J$10");
            return f;
        }
    }

    public class NoPrint : IItemPrint
    {
        public void PrintItems() => throw new NotSupportedException();
    }

}
