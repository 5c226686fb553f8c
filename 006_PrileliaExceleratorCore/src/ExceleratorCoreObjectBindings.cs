/*
 * Registers the core Excelerator services with an Autofac container builder and sets how long each
 * instance lives. The two caches are single instances, each exposed under several interfaces, so
 * every consumer and every event dispatch reaches the same object. The spreadsheet API lives once
 * per lifetime scope. The loaders, range names and validator are created anew on each resolution.
 */
using Autofac;
using Prilelia.Excelerator.Core.MetaData;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Autofac.Events;
using Prilelia.Excelerator.Types.Metadata;

namespace Prilelia.Excelerator.Core
{
    public class ExceleratorCoreObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterType<SpreadsheetIOAPI>()
                .As<ISpreadsheetIOAPI>()
                .AsSelf()
                .InstancePerLifetimeScope();


            // Registering this same instance as the event handler lets metadata change events
            // reach the cache that readers see.
            builder.RegisterType<ExcelMetaDataCache>()
                .As<IExcelMetaDataCache>()
                .As<IReadonlyExcelMetaDataCache>()
                .As<IHandleEvent<MetaDataStateChangeEvent>>()
                .SingleInstance();

            builder.RegisterType<RangeGroupStatusLoader>()
                .As<IRangeGroupStatusLoader>();

            builder.RegisterType<ExcelMetaDataLoader>()
                .As<IExcelMetaDataLoader>();

            builder.RegisterType<RangeGroupStatusCache>()
                .As<IRangeGroupStatusCache>()
                .As<IReadonlyRangeGroupStatusCache>()
                .As<IHandleEvent<SpreadsheetStateChangedEvent>>()
                .As<IHandleEvent<MetaDataStateChangeEvent>>()
                .SingleInstance();

            // The sheet name is read through the lambda each time it is needed, so range names
            // follow the spreadsheet IO's current sheet rather than its name at construction.
            builder.Register((c, p) =>
            {
                var spIO = c.Resolve<ISpreadsheetIO>();

                return new ExcelRangeNames(
                     () => spIO.SheetName
                );
            }).As<IRangeNames>();

            builder.Register((c, _) =>
                new RangeStatusValidator(
                    c.Resolve<ISpreadsheetIO>(),
                    c.Resolve<IRangeGroupStatusCache>(),
                    c.Resolve<IExcelMetaDataCache>())
            );
        }
    }
}
