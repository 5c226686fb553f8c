/*
 * Autofac module that registers this UI's price band screens, browses and services so the
 * container can build them. Most types are exposed only through their interface. The stock browse
 * and the two price band browses are also registered as their concrete class, so consumers such as
 * PriceBandsUIRouter can take them by class. The router itself is registered as an event handler,
 * and the print selection is built by a factory lambda from other resolved services.
 */
using Autofac;
using Prilelia.Excelerator.Sage200.PriceBands.UI.Browses;
using Prilelia.Excelerator.Sage200.PriceBands.UI.SideBySideDownloadWizard;
using Prilelia.Excelerator.Sage200.PriceBands.UI.SideBySideDownloadWizard.Screens;
using Prilelia.Excelerator.Sage200.PriceBands.UI.SingleListDownloadWizard.Screens;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.PriceBands;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI
{
    public class ObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterType<PriceBandTypes>().As<IPriceBandTypes>();
            builder.RegisterType<SetStartingPricesBrowse>().As<ISetStartingPricesBrowse>();
            // Any constructor parameter of type string on CopyFromPriceBandsBrowse receives the
            // fixed value "CopyFromPriceBands".
            builder.RegisterType<CopyFromPriceBandsBrowse>().As<ICopyFromPriceBandsBrowse>().WithParameter(new TypedParameter(typeof(string), "CopyFromPriceBands"));
            builder.RegisterType<UI.Browses.Currencies>().As<ICurrenciesBrowse>();

            builder.RegisterType<StockCodeBrowseList>().As<IStockCodeBrowseList>();
            builder.RegisterType<StockCodeBrowse>().As<IStockCodeBrowse>();

            // The extra As<PriceBandsStockBrowse>() lets PriceBandsUIRouter's constructor, which
            // asks for the concrete class, be satisfied; the same holds for PriceBandsBrowseByList
            // below.
            builder.RegisterType<PriceBandsStockBrowse>()
                .As<IPriceBandsStockBrowse>()
                .As<PriceBandsStockBrowse>();

            builder.RegisterType<PriceBandsBrowseByList>()
                .As<IPriceBandsBrowseByList>()
                .As<PriceBandsBrowseByList>();

            builder.RegisterType<PriceBandsBrowse>()
                .As<IPriceBandsBrowse>()
                .As<PriceBandsBrowse>();

            builder.RegisterType<PriceBandsBrowseSideBySide>()
              .As<IPriceBandsBrowseSideBySide>();

            builder.RegisterType<PriceBandDocumentLayoutBrowse>().As<IDocumentLayoutBrowse>();
            // Registered as a handler of IClientUIEvent, so published client UI events reach the
            // router's InternalHandle.
            builder.RegisterType<PriceBandsUIRouter>().As<Autofac.Events.IHandleEvent<Prilelia.Excelerator.Types.Events.IClientUIEvent>>();

            // Built by a lambda rather than by type so it can receive delegates bound to
            // INLBrowseServices methods plus fixed strings. With no As call, it resolves only as
            // PrintItemSelection itself.
            builder.Register((c, e) => new PrintItemSelection(
                c.Resolve<Prilelia.Sage200.Finance.Types.Browse.INLBrowseServices>().NominalAccountsByFieldsAsObjects,
                c.Resolve<Prilelia.Sage200.Finance.Types.Browse.INLBrowseServices>().GetNominalAccountMetadata,
                c.Resolve<IBrowseServiceBaseParams>(),
                "PriceBandsToPrint", null,
                "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/printing"
                ));
        }
    }
}
