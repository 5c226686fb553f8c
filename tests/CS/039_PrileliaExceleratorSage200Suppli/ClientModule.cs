using System;
using System.Collections.Generic;
using Autofac;
using Autofac.Events;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Core;
using Prilelia.API.Types.Core;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Excelerator.Excel;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Types;
using Prilelia.Tests.Sage200Traders;
using Excel = Microsoft.Office.Interop.Excel;

namespace Prilelia.Tests.Sage200Clients
{
    // What the user answers and what the add-in shows: confirmations are answered yes; result
    // lists, failures and errors against rows are kept.
    public class User : IHandleEvent<DisplayConfirmationEvent>, IHandleEvent<MasterDeletionEvent>, IHandleEvent<ResultsEvent>,
        IHandleEvent<AppExceptionEvent>, IHandleEvent<BusinessErrorDTOEvent>
    {
        public readonly List<ResultsEvent> Results = new List<ResultsEvent>();
        public readonly List<Exception> Failures = new List<Exception>();
        public readonly List<ErrorMessageDTO> Errors = new List<ErrorMessageDTO>();

        public void Handle(DisplayConfirmationEvent @event) => @event.Result = true;
        public void Handle(MasterDeletionEvent @event) => @event.Result = true;
        public void Handle(ResultsEvent @event) => Results.Add(@event);
        public void Handle(AppExceptionEvent @event) => Failures.Add(@event.Exception);
        public void Handle(BusinessErrorDTOEvent @event) => Errors.Add(@event.ErrorMessageDto);
    }

    public class DemoCompany : ICompanyNameProvider
    {
        public string GetSelectedCompany() => "Prilelia Demo Ltd";
        public string GetCurrentCompanyName() => "Prilelia Demo Ltd";
        public Prilelia.API.Types.Models.CompanyDetailDTO MenuSelectedCompany => null;
    }

    public class NoFileSave : IFileSaveProvider
    {
        public bool SaveToFile(FileSaveOptionsDTO fileSaveOptionsDTO, string reference) => false;
    }

    // The lookups are windows, which do not open here: none are attached.
    public class NoLookups : Prilelia.Excelerator.AddBrowseObjectsBase
    {
        public NoLookups(IExcelMetaDataCache excelMetaDataCache) : base(excelMetaDataCache)
        {
        }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
        }
    }

    // Excel with one workbook and a module's scope as the add-in's shell and the module's factory
    // in 035 join it: the shell's eventing, cache and spreadsheet objects, the module's client
    // objects, the Excel bindings and the module's server bindings, and the session logged in to
    // the stand-in's demo company. The module's own bindings register its lookups and pickers,
    // which are WPF windows that do not load here; so a test registers the module's client objects
    // as those bindings do, with the windows left out. The licence check is the one double.
    public sealed class ModuleSheet : IDisposable
    {
        public readonly Excel.Application Application = new Excel.Application();
        public readonly Excel.Worksheet Sheet;
        public readonly IContainer Container;
        public readonly User User = new User();

        public ModuleSheet(Action<ContainerBuilder> clientObjects, Module serverBindings)
        {
            Sheet = (Excel.Worksheet)Application.Workbooks.Add().ActiveSheet;
            var builder = new ContainerBuilder();
            builder.RegisterEventing();
            builder.Register(_ => new CacheManager()).SingleInstance().As<IHandleEvent<CompanyChangedEvent>>().As<ICacheManager>();
            builder.RegisterInstance(new TraderLicence()).As<ILicenceCheck>();
            builder.RegisterInstance(Application).As<Excel.Application>();
            builder.RegisterType<ExcelSpreadsheetAPI>().As<ISpreadsheetAPI>().InstancePerLifetimeScope();
            builder.RegisterInstance(new ProductState()).As<IProductState>();
            builder.RegisterModule(new Prilelia.Excelerator.ExceleratorObjectBindings());
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterModule(new Prilelia.Excelerator.Excel.ObjectBindings());
            builder.RegisterInstance(new DemoCompany()).As<ICompanyNameProvider>();
            builder.RegisterInstance(new NoFileSave()).As<IFileSaveProvider>();
            builder.RegisterInstance(User).As<IHandleEvent<DisplayConfirmationEvent>>().As<IHandleEvent<MasterDeletionEvent>>()
                .As<IHandleEvent<ResultsEvent>>().As<IHandleEvent<AppExceptionEvent>>().As<IHandleEvent<BusinessErrorDTOEvent>>();
            builder.RegisterType<NoLookups>().As<IAddExcelBrowseMetaData>();
            clientObjects(builder);
            builder.RegisterModule(serverBindings);
            Container = builder.Build();
            var application = Container.Resolve<ISageApplication>();
            application.Connect();
            application.SetActiveCompany("Prilelia Demo Ltd");
        }

        public T Module<T>() => Container.Resolve<T>();

        /// <summary>
        /// Names a range of the sheet as the range designer does: "Sheet1__Type.Property".
        /// </summary>
        public void AddRange(string rangeName, string address) =>
            Application.ActiveWorkbook.Names.Add(Sheet.Name + "__" + rangeName, "=" + Sheet.Name + "!" + address);

        public void Set(string address, object value) => Sheet.Range[address].Value = value;

        public object Get(string address) => Sheet.Range[address].Value;

        public void Dispose() => Container.Dispose();
    }
}
