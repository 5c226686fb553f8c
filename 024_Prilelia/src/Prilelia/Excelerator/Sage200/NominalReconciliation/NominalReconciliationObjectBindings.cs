/*
 * Sets up the Autofac registrations for nominal reconciliation. It pulls in the finance, browse
 * and Excelerator binding modules, and adds aggregate services that bundle constructor parameters.
 * It registers the Excelerator service and Excelerator, the metadata and options services, the
 * session browses, the account browses and the printing types. Several registrations use lambdas,
 * because their constructors need fixed settings names or values that the container can't supply.
 * Where a service is registered more than once, Autofac resolves the last registration by default,
 * so moving registrations or modules around can change what gets resolved.
 */
using Autofac;
using Autofac.Extras.AggregateService;

using Browses;

using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Services;
using Prilelia.Excelerator.Sage200.Services.NominalReconciliation;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.NominalReconciliation
{
    public class NominalReconciliationObjectBindings : Module
    {
        protected override void Load( ContainerBuilder builder )
        {
            builder.RegisterModule( new FinanceObjectBindings() );
            builder.RegisterModule( new BrowseObjectBindings() );

            // Autofac builds a proxy for this interface, and each property resolves from the
            // container when it is read.
            builder.RegisterAggregateService<IS200AddBrowseObjectsParams>();

            // PropertiesAutowired fills settable properties from the container after construction.
            builder.RegisterType<NominalReconciliationExceleratorService>()
                   .As<ExceleratorServicesBase>()
                   .PropertiesAutowired();

            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();

            builder.RegisterModule( new ExceleratorObjectBindings() );

            // Resolvable by the name "Excelerator" and as ExceleratorBase, with one shared
            // instance in each lifetime scope.
            builder.RegisterType<Excelerator>().Named<Excelerator>( "Excelerator" )
                   .As<ExceleratorBase>().InstancePerLifetimeScope();

            builder.Register( ( ctx, p ) =>
                              {
                                  ISageApplication sageApp = ctx.Resolve<ISageApplication>();
                                  // The lambda reads SageVersion each time it is called, not once
                                  // at registration, so the metadata source always sees the
                                  // current version.
                                  return new NominalReconcilliationsExcelMetadataSource( ctx.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion );
                              } )
                   .As<IExcelMetaDataSource>();

            // One instance per lifetime scope, so the metadata source and other consumers in the
            // same scope share the same options.
            builder.RegisterType<NominalReconciliationOptionsService>().As<IOptionsConfigurationService>()
                   .InstancePerLifetimeScope();

            // Registered as the concrete NominalAccountItems, with an empty settings file name and
            // null as the last argument.
            builder.Register( ( c, p ) =>
                              {
                                  IBrowseExceleratorBaseParams baseParams = c.Resolve<IBrowseExceleratorBaseParams>();

                                  INominalReconciliationAPI proxy = c.Resolve<INominalReconciliationAPI>();

                                  return new NominalAccountItems( baseParams, "", proxy, null );
                              } );

            builder.RegisterType<NominalReconciliationAddBrowseObjects>()
                   .As<IAddExcelBrowseMetaData>()
                   .PropertiesAutowired();

            // A new instance on each resolve, saving its settings under "NLReconSessionsBrowse".
            builder.Register( ( c, p ) =>
                              {
                                  IBrowseServiceBaseParams  browseParams = c.Resolve<IBrowseServiceBaseParams>();
                                  INominalReconciliationAPI proxy        = c.Resolve<INominalReconciliationAPI>();

                                  return new NLReconSessionsBrowse( browseParams, "NLReconSessionsBrowse", proxy );
                              } );

            builder.RegisterAggregateService<IDocumentLayoutItemPrintParams>();

            // Inside this namespace the qualifier Browses binds to the nested
            // Prilelia.Excelerator.Sage200.NominalReconciliation.Browses namespace, not to the
            // global Browses namespace.
            builder.RegisterType<Browses.NominalJournalDocumentLayoutBrowse>().As<IDocumentLayoutBrowse>();
            builder.RegisterType<NominalReconciliationItemPrint>().As<IItemPrint>();

            // Autofac supplies NLReconSessionsForNLCodeBrowse.Factory from this registration,
            // filling nominalCode from the delegate argument, the settings file name from the
            // parameter here and the rest from the container.
            builder.RegisterType<NLReconSessionsForNLCodeBrowse>().WithParameter( new TypedParameter( typeof( string ), "NLReconSessionsForNLCodeBrowse" ) );

            // NominalAccounts gets the session-browse factory so it can open the sessions for an
            // account. ExcludeNotForJournals is set after construction.
            builder.Register( ( c, p ) =>
                              {
                                  INLBrowseServiceParams nlParams = c.Resolve<INLBrowseServiceParams>();
                                  return new NominalAccounts( nlParams.NLBrowseServices.NominalAccountsByFieldsAsObjects, nlParams.NLBrowseServices.GetNominalAccountMetadata,
                                                              nlParams, "NLReconciliationNominalAccounts", c.Resolve<NLReconSessionsForNLCodeBrowse.Factory>() )
                                         { ExcludeNotForJournals = false };
                              } );
            // Uses the same account services as above, but under its own settings name,
            // "NLReconciliationPrint". It passes null where NominalAccounts gets the factory.
            builder.Register( ( c, p ) =>
                              {
                                  INLBrowseServiceParams nlParams = c.Resolve<INLBrowseServiceParams>();
                                  return new Prilelia.Excelerator.UI.Printing.PrintItemSelection( nlParams.NLBrowseServices.NominalAccountsByFieldsAsObjects,
                                                                                               nlParams.NLBrowseServices.GetNominalAccountMetadata, nlParams, "NLReconciliationPrint", null );
                              } );
        }
    }
}
