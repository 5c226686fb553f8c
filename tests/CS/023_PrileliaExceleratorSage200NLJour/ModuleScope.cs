using System;
using System.Collections.Generic;
using Autofac;
using Autofac.Events;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Core;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Types;
using Prilelia.Tests.Sage200Modules;
using Excel = Microsoft.Office.Interop.Excel;

namespace Prilelia.Tests.Sage200Fin
{
    // What the add-in's UI broker would show: confirmations are answered yes; messages are kept.
    public class ShownToUser : IHandleEvent<DisplayConfirmationEvent>, IHandleEvent<InformationEvent>, IHandleEvent<BusinessErrorEvent>
    {
        public readonly List<string> Messages = new List<string>();

        public void Handle(DisplayConfirmationEvent @event) => @event.Result = true;
        public void Handle(InformationEvent @event) => Messages.Add(@event.Message);
        public void Handle(BusinessErrorEvent @event) => Messages.Add(@event.Message);
    }

    // A finance module's scope as the add-in's shell and the module's factory in 035 join it: the
    // shell's eventing, cache and licence check, Excel with one workbook and the client framework's
    // bindings, the module's sheet service, layout and options as its bindings register them, then
    // the module's server bindings, logged in to the stand-in's demo company. The module's own
    // bindings also register its lookups, pickers and Excelerator, whose WPF browses do not load
    // under Mono, so the tests join the rest as those bindings do. The licence check is the one
    // double.
    public sealed class ModuleScope : IDisposable
    {
        public readonly Excel.Application Application = new Excel.Application();
        public readonly Excel.Worksheet Sheet;
        public readonly IContainer Container;
        public readonly ShownToUser User = new ShownToUser();

        public ModuleScope(Module serverBindings, Action<ContainerBuilder> clientObjects, ModuleLicence licence = null)
        {
            Sheet = (Excel.Worksheet)Application.Workbooks.Add().ActiveSheet;
            var builder = new ContainerBuilder();
            builder.RegisterEventing();
            builder.Register(_ => new CacheManager()).SingleInstance().As<IHandleEvent<CompanyChangedEvent>>().As<ICacheManager>();
            builder.RegisterInstance(licence ?? new ModuleLicence()).As<ILicenceCheck>();
            builder.RegisterInstance(Application).As<Excel.Application>();
            builder.RegisterModule(new Prilelia.Excelerator.ExceleratorObjectBindings());
            builder.RegisterModule(new Prilelia.Excelerator.Excel.ObjectBindings());
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterInstance(User).As<IHandleEvent<DisplayConfirmationEvent>>().As<IHandleEvent<InformationEvent>>()
                .As<IHandleEvent<BusinessErrorEvent>>();
            clientObjects(builder);
            builder.RegisterModule(serverBindings);
            Container = builder.Build();
            var application = Container.Resolve<ISageApplication>();
            application.Connect();
            application.SetActiveCompany("Prilelia Demo Ltd");
        }

        public ExceleratorServicesBase Service => Container.Resolve<ExceleratorServicesBase>();

        public ISpreadsheetIOAPI SheetIO => Container.Resolve<ISpreadsheetIOAPI>();

        // The module's API as the Standard client hands it to the module: flagged as the
        // Excelerator product.
        public T Api<T>() => ServerModule.Api<T>(Container);

        // The save as the module runs it: the sheet read through the module's service, the batch
        // posted through the module's API.
        public MainBusinessDTO Save() => Service.Save(Container.Resolve<IBusinessAPI>().Save, null, () => true, null, null).Result;

        public List<ErrorMessageDTO> RangeIssues() => Service.Validate(null, null, null, null, "").Issues;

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
        /// Names a range of the sheet as the range designer does: "Sheet1__Type.Property".
        /// </summary>
        public void AddRange(string rangeName, string address) =>
            Application.ActiveWorkbook.Names.Add(Sheet.Name + "__" + rangeName, "=" + Sheet.Name + "!" + address);

        public void Set(string address, object value) => Sheet.Range[address].Value = value;

        public object Get(string address) => Sheet.Range[address].Value;

        public void Dispose() => Container.Dispose();
    }
}
