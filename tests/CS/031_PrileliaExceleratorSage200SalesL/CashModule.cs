using System;
using System.Collections.Generic;
using Autofac;
using Autofac.Events;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Core;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Excel;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Types;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Tests.Sage200Modules;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.SalesLedgerAllocation;
using Prilelia.Excelerator.Sage200.Services.LedgerAllocation;
using Prilelia.Excelerator.Sage200.Services.SalesLedgerAllocation;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using Prilelia.Sage200.SalesLedgerAllocation.Server;
using Excel = Microsoft.Office.Interop.Excel;

namespace Prilelia.Tests.Sage200Cash
{
    // What the user answers and what the add-in shows: confirmations are answered as the test
    // sets; result lists, alerts, failures and errors against rows are kept.
    public class CashUser : IHandleEvent<DisplayConfirmationEvent>, IHandleEvent<ResultsEvent>, IHandleEvent<AlertEvent>,
        IHandleEvent<AppExceptionEvent>, IHandleEvent<BusinessErrorDTOEvent>, IHandleEvent<BusinessErrorEvent>, IHandleEvent<InformationEvent>
    {
        public bool Answer = true;
        public readonly List<string> Asked = new List<string>();
        public readonly List<ResultsEvent> Results = new List<ResultsEvent>();
        public readonly List<string> Alerts = new List<string>();
        public readonly List<Exception> Failures = new List<Exception>();
        public readonly List<ErrorMessageDTO> Errors = new List<ErrorMessageDTO>();
        public readonly List<string> BusinessErrors = new List<string>();

        public void Handle(DisplayConfirmationEvent @event)
        {
            Asked.Add(@event.ConfirmationTitle);
            @event.Result = Answer;
        }

        public void Handle(ResultsEvent @event) => Results.Add(@event);
        public void Handle(AlertEvent @event) => Alerts.Add(@event.Message);
        public void Handle(InformationEvent @event) => Alerts.Add(@event.Message);
        public void Handle(AppExceptionEvent @event) => Failures.Add(@event.Exception);
        public void Handle(BusinessErrorDTOEvent @event) => Errors.Add(@event.ErrorMessageDto);
        public void Handle(BusinessErrorEvent @event) => BusinessErrors.Add(@event.Message);
    }

    public class CashCompany : ICompanyNameProvider
    {
        public string GetSelectedCompany() => "Prilelia Demo Ltd";
        public string GetCurrentCompanyName() => "Prilelia Demo Ltd";
        public Prilelia.API.Types.Models.CompanyDetailDTO MenuSelectedCompany => null;
    }

    public class CashNoFileSave : IFileSaveProvider
    {
        public bool SaveToFile(FileSaveOptionsDTO fileSaveOptionsDTO, string reference) => false;
    }

    public class CashProductState : IProductState
    {
        public IDictionary<string, object> Settings { get; set; } = new Dictionary<string, object>();
    }

    // The lookups are windows, which do not open here: none are attached.
    public class CashNoLookups : Prilelia.Excelerator.AddBrowseObjectsBase
    {
        public CashNoLookups(IExcelMetaDataCache excelMetaDataCache) : base(excelMetaDataCache)
        {
        }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
        }
    }

    // Excel with one workbook and a module's scope as the add-in's shell and the module's factory
    // in 035 join it: the shell's eventing and cache, the spreadsheet objects, the module's client
    // bindings, the Excel bindings and the module's server bindings, and the session logged in to
    // the stand-in's demo company. The lookups are WPF windows that do not load here and are left
    // out; a test replaces other windows the same way. The licence check is the one double.
    public sealed class CashSheet : IDisposable
    {
        public readonly Excel.Application Application = new Excel.Application();
        public readonly Excel.Worksheet Sheet;
        public readonly IContainer Container;
        public readonly CashUser User = new CashUser();
        public readonly ModuleLicence Licence = new ModuleLicence();

        public CashSheet(Module clientBindings, Module serverBindings, Action<ContainerBuilder> windows = null)
        {
            Sheet = (Excel.Worksheet)Application.Workbooks.Add().ActiveSheet;
            var builder = new ContainerBuilder();
            builder.RegisterEventing();
            builder.Register(_ => new CacheManager()).SingleInstance().As<IHandleEvent<CompanyChangedEvent>>().As<ICacheManager>();
            builder.RegisterInstance(Licence).As<ILicenceCheck>();
            builder.RegisterInstance(Application).As<Excel.Application>();
            builder.RegisterType<ExcelSpreadsheetAPI>().As<ISpreadsheetAPI>().InstancePerLifetimeScope();
            builder.RegisterInstance(new CashProductState()).As<IProductState>();
            builder.RegisterModule(new Prilelia.Excelerator.Excel.ObjectBindings());
            builder.RegisterInstance(new CashCompany()).As<ICompanyNameProvider>();
            builder.RegisterInstance(new CashNoFileSave()).As<IFileSaveProvider>();
            builder.RegisterInstance(User).As<IHandleEvent<DisplayConfirmationEvent>>().As<IHandleEvent<ResultsEvent>>()
                .As<IHandleEvent<AlertEvent>>().As<IHandleEvent<InformationEvent>>().As<IHandleEvent<AppExceptionEvent>>()
                .As<IHandleEvent<BusinessErrorDTOEvent>>().As<IHandleEvent<BusinessErrorEvent>>();
            builder.RegisterModule(clientBindings);
            builder.RegisterModule(serverBindings);
            builder.RegisterType<CashNoLookups>().As<IAddExcelBrowseMetaData>();
            windows?.Invoke(builder);
            Container = builder.Build();
            var application = Container.Resolve<ISageApplication>();
            application.Connect();
            application.SetActiveCompany("Prilelia Demo Ltd");
        }

        public T Resolve<T>() => Container.Resolve<T>();

        /// <summary>
        /// Names a range of the sheet as the range designer does: "Sheet1__Type.Property".
        /// </summary>
        public void AddRange(string rangeName, string address) =>
            Application.ActiveWorkbook.Names.Add(Sheet.Name + "__" + rangeName, "=" + Sheet.Name + "!" + address);

        public void Set(string address, object value) => Sheet.Range[address].Value = value;

        public object Get(string address) => Sheet.Range[address].Value;

        // A text unique to one run, so that what a test posts is told apart from earlier runs.
        public static string Unique(string prefix) => prefix + Guid.NewGuid().ToString("N").Substring(0, 8).ToUpperInvariant();

        public void Dispose() => Container.Dispose();
    }

    // The SL receipts and allocation module's client objects as SalesLedgerAllocationObjectBindings
    // registers them, less its lookups and pickers (WPF windows that do not load here): the
    // module's sheet service, range rules, download, options and layout, and the module itself,
    // whose download picker is such a window.
    public class SalesAllocationClient : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterAggregateService<Prilelia.Excelerator.Sage200.Finance.IS200ExceleratorBaseServiceAggregate>();
            builder.RegisterModule<Prilelia.Excelerator.ExceleratorObjectBindings>();
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterAggregateService<ISLBrowseServiceParams>();
            builder.RegisterType<SalesLedgerAllocationExceleratorService>().As<ExceleratorServicesBase>();
            builder.Register((c, y) => new LedgerAllocationRangeStatusValidator<SalesBankAllocationDTO, SalesAllocationDTO, SalesAllocationDetailDTO>(
                c.Resolve<ISpreadsheetIO>(), c.Resolve<IReadonlyRangeGroupStatusCache>(), c.Resolve<IExcelMetaDataCache>())).As<RangeStatusValidator>();
            builder.Register(c => new Prilelia.Excelerator.Sage200.SalesLedgerAllocation.Excelerator(c.Resolve<Prilelia.Excelerator.Sage200.Finance.IS200ExceleratorBaseServiceAggregate>(), c.Resolve<ILedgerAllocationDownload>(), null))
                .As<ExceleratorBase>().AsSelf().InstancePerLifetimeScope();
            builder.Register((c, y) => new SalesLedgerAllocationDownload(c.Resolve<IExceleratorServicesBaseParams>(), c.Resolve<ExceleratorServicesBase>(),
                c.Resolve<ISLBrowseServiceParams>().SLBrowseServices, c.Resolve<Prilelia.DTO.Base.IProductState>())).As<ILedgerAllocationDownload>();
            builder.RegisterType<SalesAllocationOptionsService>().As<IOptionsConfigurationService>().InstancePerLifetimeScope();
            builder.Register((ctx, p) =>
            {
                var sageApp = ctx.Resolve<ISageApplication>();
                return new SalesLedgerAllocationExcelMetadataSource(ctx.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
            }).As<IExcelMetaDataSource>();
            builder.RegisterType<CashNoPrint>().As<Prilelia.Excelerator.Sage200.Types.Interfaces.IItemPrint>();
        }

        // A receipts sheet: the bank in A, the customer's row (account, cash reference, amount,
        // allocated this time) in B to E, and the items the cash goes to (reference, outstanding,
        // amount to allocate) in F to H, on rows 2 to 6.
        public static CashSheet Sheet()
        {
            var f = new CashSheet(new SalesAllocationClient(), new SalesLedgerAllocationStandardObjectBindings());
            f.AddRange("SalesBankAllocationDTO.BankCode", "$A$2:$A$6");
            f.AddRange("SalesAllocationDTO.Account", "$B$2:$B$6");
            f.AddRange("SalesAllocationDTO.Reference", "$C$2:$C$6");
            f.AddRange("SalesAllocationDTO.CashAmount", "$D$2:$D$6");
            f.AddRange("SalesAllocationDTO.AllocateThisTime", "$E$2:$E$6");
            f.AddRange("SalesAllocationDetailDTO.Reference", "$F$2:$F$6");
            f.AddRange("SalesAllocationDetailDTO.Outstanding", "$G$2:$G$6");
            f.AddRange("SalesAllocationDetailDTO.AllocateAmount", "$H$2:$H$6");
            return f;
        }
    }

    // The print's layout and item pickers are windows.
    public class CashNoPrint : Prilelia.Excelerator.Sage200.Types.Interfaces.IItemPrint
    {
        public void PrintItems() { }
    }
}
