using System;
using System.Collections.Generic;
using Autofac;
using Autofac.Core;
using Autofac.Events;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Core;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Excelerator;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Excel;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Types;
using Prilelia.Tests.StockServer;
using Excel = Microsoft.Office.Interop.Excel;

namespace Prilelia.Tests.Sage200Client
{
    // What the user answers and is shown: the add-in's UI broker would ask and show these.
    public class User : IHandleEvent<DisplayConfirmationEvent>, IHandleEvent<MasterDeletionEvent>, IHandleEvent<AlertEvent>,
        IHandleEvent<ResultsEvent>, IHandleEvent<BusinessErrorEvent>, IHandleEvent<AppExceptionEvent>, IHandleEvent<BusinessWarningUIEvent>, IHandleEvent<IClientUIEvent>
    {
        public readonly List<IClientUIEvent> Shown = new List<IClientUIEvent>();
        public void Handle(IClientUIEvent @event) => Shown.Add(@event);

        public bool Answer = true;
        public readonly List<string> Asked = new List<string>();
        public readonly List<string> Alerts = new List<string>();
        public readonly List<ResultsEvent> Results = new List<ResultsEvent>();
        public readonly List<string> Errors = new List<string>();

        public void Handle(DisplayConfirmationEvent @event)
        {
            Asked.Add(@event.Message);
            @event.Result = Answer;
        }

        public void Handle(MasterDeletionEvent @event) => @event.Result = Answer;
        public void Handle(AlertEvent @event) => Alerts.Add(@event.Message);
        public void Handle(ResultsEvent @event) => Results.Add(@event);
        public void Handle(BusinessErrorEvent @event) => Errors.Add(@event.Message);

        // A warning from the server's validation: the user carries on only when a test says so.
        public bool ContinueOnWarning;
        public readonly List<string> Warnings = new List<string>();

        public void Handle(BusinessWarningUIEvent @event)
        {
            Warnings.Add(@event.WarningArgs.WarningData.Description);
            @event.WarningArgs.ContinueSelected = ContinueOnWarning;
            @event.WarningArgs.WarningData.HasBeenHandled = true;
        }
        public void Handle(AppExceptionEvent @event) => Errors.Add(@event.Exception.Message);
    }

    public class Company : ICompanyNameProvider
    {
        public string GetSelectedCompany() => "Prilelia Demo Ltd";
        public string GetCurrentCompanyName() => "Prilelia Demo Ltd";
        public Prilelia.API.Types.Models.CompanyDetailDTO MenuSelectedCompany => null;
    }

    public class NoFileSave : IFileSaveProvider
    {
        public bool SaveToFile(FileSaveOptionsDTO fileSaveOptionsDTO, string reference) => false;
    }

    // The pick lists are windows: none are attached in these tests.
    public class NoBrowseObjects : AddBrowseObjectsBase
    {
        public NoBrowseObjects(IExcelMetaDataCache excelMetaDataCache) : base(excelMetaDataCache)
        {
        }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
        }
    }

    // A module's scope as the add-in and the module's factory in 035 join it: the shell's
    // eventing and cache, Excel with one workbook, the server bindings logged in to the demo
    // company, and the module's client classes (its bindings register WPF pick lists, which Mono
    // cannot load, so each test joins the module's other client classes as they do). The licence
    // check is the one double.
    public sealed class ClientModule : IDisposable
    {
        public readonly Excel.Application Application = new Excel.Application();
        public readonly Excel.Worksheet Sheet;
        public readonly IContainer Container;
        public readonly User User = new User();
        public readonly StockLicence Licence = new StockLicence();

        public ClientModule(IModule serverBindings, Action<ContainerBuilder> clientBindings)
        {
            Sheet = (Excel.Worksheet)Application.Workbooks.Add().ActiveSheet;
            var builder = new ContainerBuilder();
            builder.RegisterEventing();
            builder.Register(_ => new CacheManager()).SingleInstance().As<IHandleEvent<CompanyChangedEvent>>().As<ICacheManager>();
            builder.RegisterInstance(Licence).As<ILicenceCheck>();
            builder.RegisterModule(serverBindings);
            builder.RegisterInstance(Application).As<Excel.Application>();
            builder.RegisterModule(new ExceleratorObjectBindings());
            builder.RegisterModule(new Prilelia.Excelerator.Excel.ObjectBindings());
            builder.RegisterType<ExcelSpreadsheetAPI>().As<ISpreadsheetAPI>();
            builder.RegisterInstance(User).As<IHandleEvent<DisplayConfirmationEvent>>().As<IHandleEvent<MasterDeletionEvent>>()
                .As<IHandleEvent<AlertEvent>>().As<IHandleEvent<ResultsEvent>>().As<IHandleEvent<BusinessErrorEvent>>().As<IHandleEvent<AppExceptionEvent>>().As<IHandleEvent<BusinessWarningUIEvent>>().As<IHandleEvent<IClientUIEvent>>();
            builder.RegisterInstance(new Company()).As<ICompanyNameProvider>();
            builder.RegisterInstance(new NoFileSave()).As<IFileSaveProvider>();
            builder.RegisterType<NoBrowseObjects>().As<IAddExcelBrowseMetaData>();
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            clientBindings(builder);
            Container = builder.Build();
            var application = Container.Resolve<ISageApplication>();
            application.Connect();
            application.SetActiveCompany("Prilelia Demo Ltd");
            // The Excelerator product asks for its STPR product codes (the Standard client sets
            // this when it creates the module).
            if (Container.Resolve<IBusinessAPI>() is ILicencingAPI licencing) licencing.IsExcelerator = true;
        }

        public T Excelerator<T>() where T : ExceleratorBase => (T)Container.Resolve<ExceleratorBase>();

        // Options as the module's options service defines them, with the defaults a test gives
        // (the options file is not written under Mono).
        public static Prilelia.Excelerator.Types.Configuration.OptionDefinitionList WithDefaults(Prilelia.Excelerator.Types.Configuration.OptionDefinitionList options, Dictionary<string, string> defaults)
        {
            foreach (var option in options)
            {
                if (defaults.TryGetValue(option.Key, out var value)) option.DefaultValue = value;
            }
            return options;
        }

        /// <summary>
        /// Names a range of the sheet as the range designer does: "Sheet1__Type.Property".
        /// </summary>
        public void AddRange(string rangeName, string address)
        {
            Application.ActiveWorkbook.Names.Add(Sheet.Name + "__" + rangeName, "=" + Sheet.Name + "!" + address);
        }

        public void Set(string address, object value) => Sheet.Range[address].Value = value;

        public object Get(string address) => Sheet.Range[address].Value;

        public void Dispose() => Container.Dispose();
    }
}
