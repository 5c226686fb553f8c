/*
 * Sets up the Autofac container for the Excel add-in's Sage200 components. Most services get one
 * instance per lifetime scope, while the cache manager and the product state are single shared
 * instances. Several components are registered both under their service type and as event
 * handlers, so one object serves calls and also receives the events published to it.
 */
using Autofac;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Excelerator.Excel;
using Prilelia.Excelerator.Sage200.Standard.Core;
using Prilelia.Excelerator.Shared;
using Prilelia.Excelerator.Standard.Configuration;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Types;

namespace Prilelia.Excelerator.Sage200.Shared
{
    public class ModuleProvider : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            // The cache manager is one shared object that also handles CompanyChangedEvent, so the
            // single cache is cleared when the company changes.
            builder.Register(_ => new CacheManager()).SingleInstance()
                .As<Autofac.Events.IHandleEvent<CompanyChangedEvent>>()
                .As<ICacheManager>();
            builder.RegisterType<ExcelSpreadsheetAPI>().As<ISpreadsheetAPI>().PropertiesAutowired().As<Autofac.Events.IHandleEvent<BulkSpreadsheetProcessingEvent>>().InstancePerLifetimeScope();
            // The module order comes from the list named "StandardSage200ModuleList".
            builder.Register<IModuleOrderProvider>(_ => new ModuleOrderListProvider("StandardSage200ModuleList")).InstancePerLifetimeScope();
            builder.RegisterType<Sage200AssemblyDefinitionsDAO>().As<IAssemblyDefinitionsDAO>().InstancePerLifetimeScope();
            builder.RegisterType<Sage200AssemblyLoader>().As<IAssemblyLoader>().PropertiesAutowired().InstancePerLifetimeScope();
            builder.RegisterType<Sage200ExceleratorLoader>().As<ExceleratorLoader>().PropertiesAutowired().As<Autofac.Events.IHandleEvent<RibbonButtonEnableEvent>>().InstancePerLifetimeScope().As<Autofac.Events.IHandleEvent<SpreadsheetEditStateChangedEvent>>();
            builder.RegisterType<Sage200ModuleRibbonLoader>().As<ModuleRibbonLoader>().PropertiesAutowired().As<Autofac.Events.IHandleEvent<SpreadsheetSelectionChangedEvent>>().InstancePerLifetimeScope().As<Autofac.Events.IHandleEvent<SpreadsheetStateChangedEvent>>();
            builder.RegisterType<StandardExConfiguration>().As<IExConfiguration>().InstancePerLifetimeScope();
            // The product state is registered both as IProductState and as its concrete type, so
            // both resolve to the same single settings object.
            builder.Register(_ => new S200ProductState()).As<IProductState>().As<S200ProductState>().SingleInstance();
        }
    }
}
