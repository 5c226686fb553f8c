/*
 * Autofac module that assembles the NL journals Excelerator. It pulls in the finance, browse and
 * Excelerator modules, then registers the metadata source, options service, browses, printing
 * pieces, range validator and the Excelerator itself. Most registrations only name a type; lambdas
 * are used where constructor arguments come from other resolved services or fixed values. The
 * Excelerator is built last and takes the two named transaction browses, so those names must match
 * between registration and resolution.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Browses.NL;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.NLJournals.Browses;
using Prilelia.Excelerator.Sage200.NLJournals.Printing;
using Prilelia.Excelerator.Sage200.Services.NLJournals;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Sage200.UI.NL;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.NominalLedger;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.NominalLedger;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Excelerator.Sage200.NLJournals
{
    public class NLJournalsObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new FinanceObjectBindings());
            builder.RegisterModule(new BrowseObjectBindings());
            builder.RegisterModule(new ExceleratorObjectBindings());
            // An aggregate service is a generated proxy whose interface members resolve their
            // services from the container.
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterType<NLJournalsExceleratorService>().As<ExceleratorServicesBase>();
            // PropertiesAutowired fills the public browse properties that AddBrowseObjects hands
            // out through its factories.
            builder.RegisterType<NLJournalsAddBrowseObjects>()
                .As<IAddExcelBrowseMetaData>().PropertiesAutowired();

            builder.Register<IExcelMetaDataSource>((ctx, _) =>
            {
                // The application is resolved once, when the source is built. The version lambda
                // then reads SageVersion each time it is invoked, so a later version change is
                // seen.
                var sageApp = ctx.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();
                return new NLJournalsExcelMetaDataSource(ctx.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
            });

            // There is one options service per lifetime scope, so the metadata source and other
            // consumers in that scope share its state.
            builder.RegisterType<NLJournalsOptionsService>().As<IOptionsConfigurationService>().InstancePerLifetimeScope();

            builder.RegisterType<NLJournalNominalAccountsBrowse>();

            builder.RegisterAggregateService<IDocumentLayoutItemPrintParams>();
            // The TypedParameter fills the constructor's string argument with a fixed name for
            // these instances.
            builder.RegisterType<CostCentres>().WithParameter(new TypedParameter(typeof(string), "NLJournalsCostCentres"));
            builder.RegisterType<Departments>().WithParameter(new TypedParameter(typeof(string), "NLJournalsDepartments"));

            builder.RegisterType<NLJournalTaxCodesBrowse>();
            builder.RegisterType<TransactionAnalysis>().PropertiesAutowired();
            builder.RegisterType<TaxTypes>();
            builder.RegisterType<JournalTypes>().PropertiesAutowired();
            builder.RegisterType<PostingOptions>().PropertiesAutowired();

            // Both transaction browses are built the same way and differ by registration name; the
            // Excelerator tells each whether it lists posted or held journals. Named registrations
            // are only returned by ResolveNamed.
            builder.RegisterAggregateService<INLJournalServiceAggregate>();
            builder.RegisterAggregateService<INLJournalSettingsAPI>();
            // With no lifetime modifier, each resolve builds a new browse, so the two names never
            // share an instance.
            builder.Register((ctx, _) => new NLTransactionsBrowse(ctx.Resolve<INLJournalServiceAggregate>(),
                ctx.Resolve<INLJournalSettingsAPI>(), ctx.Resolve<ISpreadsheetIO>())).Named<NLTransactionsBrowse>("UnPostedJournals");

            builder.Register((ctx, _) => new NLTransactionsBrowse(ctx.Resolve<INLJournalServiceAggregate>(),
                ctx.Resolve<INLJournalSettingsAPI>(), ctx.Resolve<ISpreadsheetIO>())).Named<NLTransactionsBrowse>("PostedJournals");

            // Both the name and the AllInUse filter are fixed constructor arguments.
            builder.RegisterType<TaxCodesBrowseBaseGeneric<NLJournalDetailDTO>>()
                .WithParameter(new TypedParameter(typeof(string), "NLTaxCodes"))
                .WithParameter(new TypedParameter(typeof(TaxCodeFilter), TaxCodeFilter.AllInUse));

            // Resolving IDocumentLayoutBrowse yields the nominal journal layout browse.
            builder.RegisterType<NominalJournalDocumentLayoutBrowse>().As(typeof(IDocumentLayoutBrowse));

            builder.RegisterType<NLItemPrint>().As<IItemPrint>();

            builder.Register((c, p) =>
            {
                var nlParams = c.Resolve<INLBrowseServiceParams>();
                // Each resolve builds a new selector whose args factory makes fresh
                // NominalAccountsDataServiceArgs with null and false on every call.
                return new PrintItemSelection(nlParams.NLBrowseServices.NominalAccountsByFieldsAsObjects, nlParams.NLBrowseServices.GetNominalAccountMetadata,
                    nlParams, "NLJournalsPrint", () => new NominalAccountsDataServiceArgs(null, false));
            });

            // Registered under the base RangeStatusValidator type, so consumers of the base get
            // the NL journals subclass.
            builder.Register<RangeStatusValidator>((c, _) => new NLJournalsRangeStatusValidator(c.Resolve<ISpreadsheetIO>(),
                c.Resolve<IReadonlyRangeGroupStatusCache>(),
                c.Resolve<IExcelMetaDataCache>()));

            // There is one Excelerator per lifetime scope. The unposted browse is passed second
            // and the posted browse third, so swapping the names would swap their roles.
            builder.Register<ExceleratorBase>((c, _) => new Excelerator(c.Resolve<IS200ExceleratorBaseServiceAggregate>(),
                c.ResolveNamed<NLTransactionsBrowse>("UnPostedJournals"),
                c.ResolveNamed<NLTransactionsBrowse>("PostedJournals"))).InstancePerLifetimeScope();
        }
    }
}
