using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Autofac.Core;
using Autofac.Events;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Core;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Excel;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Types;
using Prilelia.Tests.OrderServers;
using Excel = Microsoft.Office.Interop.Excel;
using OptionDefinitionList = Prilelia.Excelerator.Types.Configuration.OptionDefinitionList;

namespace Prilelia.Tests.OrderClients
{
    // What the user answers and is shown: the add-in's UI broker would ask and show these.
    public class User : IHandleEvent<DisplayConfirmationEvent>, IHandleEvent<AlertEvent>, IHandleEvent<ResultsEvent>,
        IHandleEvent<ResultsWithConfirmationEvent>, IHandleEvent<BusinessErrorEvent>, IHandleEvent<AppExceptionEvent>, IHandleEvent<InformationEvent>,
        IHandleEvent<BusinessErrorDTOEvent>, IHandleEvent<ValidationResultsAlertEvent>
    {
        public bool Answer = true;
        public readonly List<string> Asked = new List<string>();
        public readonly List<string> Alerts = new List<string>();
        public readonly List<ResultsEvent> Results = new List<ResultsEvent>();
        public readonly List<string> Errors = new List<string>();
        public readonly List<string> Information = new List<string>();
        // The faults the server gave back, each as "message id:row".
        public readonly List<string> Faults = new List<string>();

        public void Handle(DisplayConfirmationEvent @event)
        {
            Asked.Add(@event.Message);
            @event.Result = Answer;
        }

        public void Handle(ResultsWithConfirmationEvent @event)
        {
            Asked.Add(@event.Header);
            @event.Result = Answer;
        }

        public void Handle(AlertEvent @event) => Alerts.Add(@event.Message);
        public void Handle(ResultsEvent @event) => Results.Add(@event);
        public void Handle(BusinessErrorEvent @event) => Errors.Add(@event.Message);
        public void Handle(AppExceptionEvent @event) => Errors.Add(@event.Exception.ToString());
        public void Handle(InformationEvent @event) => Information.Add(@event.Message);
        public void Handle(BusinessErrorDTOEvent @event) => Faults.Add(@event.ErrorMessageDto.MessageId + ":" + @event.ErrorMessageDto.SourceId);
        public void Handle(ValidationResultsAlertEvent @event) => Faults.AddRange(@event.validationResults.Select(e => e.MessageId + ":" + e.SourceId));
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

    // The pick lists are windows: none are attached, and the additional charges list is not opened.
    public class NoBrowseObjects : AddBrowseObjectsBase
    {
        public NoBrowseObjects(IExcelMetaDataCache excelMetaDataCache) : base(excelMetaDataCache)
        {
        }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
        }
    }

    public class NoPickList : IAdditionalChargesBrowse
    {
        public int Index { get; set; }
        public ExcelMetaDataField CurrentRange { get; set; }
        public int OffsetInBrowseRange { get; set; }
        public bool UseMultiSelection { get; set; }
        public bool DisplayBrowse() => throw new NotSupportedException();
        public bool IsFastEntry { get; set; }
        public string EnteredValue { get; set; }
        public bool DontFilterIfOneFound { get; set; }
    }

    // The document download browse is a window: the user picks the document numbers a test gives,
    // and the documents go to the sheet from row 1 as the order browse writes them, fetched by the
    // function the module's bindings hand the browse.
    public class DocumentPicker : IOrder
    {
        private readonly Func<OrderDataServiceArgs, IEnumerable<OrderDTO>> _fetch;
        private readonly ISpreadsheetIOAPI _sheet;
        public readonly List<string> Numbers = new List<string>();

        public DocumentPicker(Func<OrderDataServiceArgs, IEnumerable<OrderDTO>> fetch, ISpreadsheetIOAPI sheet)
        {
            _fetch = fetch;
            _sheet = sheet;
        }

        public bool DisplayBrowse()
        {
            var row = 1;
            foreach (var document in _fetch(new OrderDataServiceArgs(Numbers, false))) _sheet.PutDTOToSheet(document, ref row);
            return true;
        }

        public string Caption { get; set; }
        public bool IsDownload { get; set; }
        public bool NoDataFound => false;
        public BrowseDataResult BrowseData() => throw new NotSupportedException();
        public int Index { get; set; }
        public ExcelMetaDataField CurrentRange { get; set; }
        public int OffsetInBrowseRange { get; set; }
        public bool UseMultiSelection { get; set; }
        public bool IsFastEntry { get; set; }
        public string EnteredValue { get; set; }
        public bool DontFilterIfOneFound { get; set; }
    }

    // An order module's scope as the add-in and the module's factory in 035 join it: the shell's
    // eventing and cache, Excel with one workbook, the server bindings logged in to the demo
    // company, and the module's client classes as its bindings join them (its bindings register
    // WPF pick lists and print pickers, which Mono cannot load). The licence check is the one double.
    public sealed class OrderSheet : IDisposable
    {
        public readonly Excel.Application Application = new Excel.Application();
        public readonly Excel.Worksheet Sheet;
        public readonly IContainer Container;
        public readonly User User = new User();
        public readonly OrderLicence Licence = new OrderLicence();

        public OrderSheet(IModule serverBindings, Action<ContainerBuilder> clientBindings)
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
            builder.RegisterInstance(User).AsImplementedInterfaces();
            builder.RegisterInstance(new Company()).As<ICompanyNameProvider>();
            builder.RegisterInstance(new NoFileSave()).As<IFileSaveProvider>();
            builder.RegisterType<NoBrowseObjects>().As<IAddExcelBrowseMetaData>();
            builder.RegisterInstance(new NoPickList()).As<IAdditionalChargesBrowse>();
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterAggregateService<IS200ExceleratorBaseServiceAggregate>();
            builder.RegisterAggregateService<IOrderExceleratorServiceAggregate>();
            // The order line deletion list is a window too.
            builder.RegisterInstance<OrderDetailsBrowse.Factory>(order => throw new NotSupportedException());
            clientBindings(builder);
            Container = builder.Build();
            var application = Container.Resolve<ISageApplication>();
            application.Connect();
            application.SetActiveCompany("Prilelia Demo Ltd");
            // The Excelerator product asks for its STPR product codes (035's Standard client
            // bindings set this as they create the module's API).
            if (Container.Resolve<IBusinessAPI>() is ILicencingAPI licencing) licencing.IsExcelerator = true;
        }

        public T Module<T>() => Container.Resolve<T>();

        // Options as the module's options service defines them, with the defaults a test gives
        // (the options file is not written under Mono).
        public static OptionDefinitionList WithDefaults(OptionDefinitionList options, Dictionary<string, string> defaults)
        {
            foreach (var option in options)
            {
                if (defaults.TryGetValue(option.Key, out var value)) option.DefaultValue = value;
            }
            return options;
        }

        /// <summary>
        /// Names a range of the sheet as the range designer does: "Sheet1__Type.Property"; a text
        /// range is formatted as text, as the designer formats the ranges of string fields.
        /// </summary>
        public void AddRange(string rangeName, string address, bool text = false)
        {
            Application.ActiveWorkbook.Names.Add(Sheet.Name + "__" + rangeName, "=" + Sheet.Name + "!" + address);
            if (text) Sheet.Range[address].NumberFormat = "@";
        }

        public void Set(string address, object value) => Sheet.Range[address].Value = value;

        public object Get(string address) => Sheet.Range[address].Value;

        public static string Unique(string prefix) => prefix + Guid.NewGuid().ToString("N").Substring(0, 8).ToUpperInvariant();

        public void Dispose() => Container.Dispose();
    }
}
