/*
 * Builds a price bands ClientModule for tests. Create turns the layout choice and band count into
 * option defaults through PriceBandOptions, then registers the module's services. Window-based
 * parts are replaced: PriceBandPrint counts report requests, and DownloadWizard answers both
 * download selection events with bands fetched from IPriceBandsAPI. Both replacements are single
 * per lifetime scope, so a test that resolves them from the module's container acts on the same
 * instance the Excelerator uses.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Autofac.Events;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.PriceBands;
using Prilelia.Excelerator.Sage200.Services.PriceBands;
using Prilelia.Excelerator.Sage200.Types.Events;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Sage200.Types.PriceBands;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.PriceBands;
using Prilelia.Sage200.PriceBands.Server;
using Prilelia.Tests.Sage200Client;
using PriceBandsExcelerator = Prilelia.Excelerator.Sage200.PriceBands.Excelerator;

namespace Prilelia.Tests.PriceBandsClient
{
    // The price band module's options, kept under the tests' own application name.
    public class PriceBandOptions : PriceBandsOptionsService
    {
        /// <summary>
        /// Option values by name, laid over the base option definitions by
        /// ClientModule.WithDefaults. Create sets UsePriceBandSideBySide and SideBySideItemsSize
        /// here before building the module.
        /// </summary>
        public readonly Dictionary<string, string> Defaults = new Dictionary<string, string>();

        protected override string ApplicationName => "Sage200PriceBandsTests";

        protected override Prilelia.Excelerator.Types.Configuration.OptionDefinitionList OptionDefinitions() =>
            ClientModule.WithDefaults(base.OptionDefinitions(), Defaults);
    }

    // The price band report's pickers are windows: the test records that the report was asked for.
    public class PriceBandPrint : IItemPrint
    {
        /// <summary>
        /// Incremented by each PrintItems call; tests expect 1 after a valid report and 0 after
        /// rejected ranges.
        /// </summary>
        public int Printed;
        public void PrintItems() => Printed++;
    }

    // The download wizards are windows: the user picks the bands a test gives (none: cancels),
    // and the bands are downloaded as the UI router (027) does when its wizard finishes.
    public class DownloadWizard : IHandleEvent<SingleListDownloadSelectionEvent>, IHandleEvent<SideBySideDownloadSelectionEvent>
    {
        private readonly IPriceBandsAPI _api;
        /// <summary>
        /// The bands the simulated user picks; an empty list means the wizard was cancelled.
        /// </summary>
        public readonly List<string> PriceBands = new List<string>();
        /// <summary>
        /// The clear option returned with each result; ClearAll unless a test changes it.
        /// </summary>
        public DownloadClearOptionEnum StartPosition = DownloadClearOptionEnum.ClearAll;
        /// <summary>
        /// Null until a side-by-side selection event arrives, then the default bands that event
        /// offered.
        /// </summary>
        public List<(string, object)> SheetPriceBands;

        public DownloadWizard(IPriceBandsAPI api) => _api = api;

        /// <summary>
        /// An empty list yields a default result, which reads as a cancel. Otherwise every named
        /// band is fetched in one API call with download type None and returned flagged true with
        /// StartPosition. For example, {"Standard", name} gives one call with two parameter sets.
        /// </summary>
        private PriceBandsDownloadSelectionResult Download() => PriceBands.Count == 0
            ? new PriceBandsDownloadSelectionResult()
            : new PriceBandsDownloadSelectionResult(true, _api.GetPriceBandByParameters(new PriceBandsDataServiceArgs(
                PriceBands.Select(x => new PriceBandDownloadParameters(x, PriceBandDownloadType.None, null)).ToList(), new List<string>())), StartPosition);

        public void Handle(SingleListDownloadSelectionEvent @event) => @event.Result = Download();

        /// <summary>
        /// The sheet's defaults are recorded before answering, so they are kept even when the
        /// wizard then cancels.
        /// </summary>
        public void Handle(SideBySideDownloadSelectionEvent @event)
        {
            SheetPriceBands = @event.DefaultPriceBands;
            @event.Result = Download();
        }
    }

    // The price bands module as 026's and 027's ObjectBindings and 065's server bindings join it
    // (less the pick lists, the download wizards and the print pickers).
    public static class PriceBandSheet
    {
        public static ClientModule Create(bool sideBySide, int bands = 2)
        {
            var options = new PriceBandOptions();
            // Options are held as strings, so the flag becomes "True" or "False" and the count its
            // decimal text, e.g. "2".
            options.Defaults["UsePriceBandSideBySide"] = sideBySide.ToString();
            options.Defaults["SideBySideItemsSize"] = bands.ToString();
            return new ClientModule(new StandardPriceBandsObjectBindings(), builder =>
            {
                builder.RegisterInstance(options).As<IOptionsConfigurationService>();
                // ISageApplication is resolved once, when the metadata source is built. The lambda
                // then reads SageVersion each time the source asks for it.
                builder.Register(c =>
                {
                    var sageApp = c.Resolve<ISageApplication>();
                    return new PriceBandsExcelMetadataSource(c.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
                }).As<IExcelMetaDataSource>();
                builder.RegisterType<PriceBandsToSheet>().As<IPriceBandsToSheet>();
                builder.RegisterType<PriceBandsLoader>();
                // One service per lifetime scope, reachable both as ExceleratorServicesBase and as
                // its own type.
                builder.RegisterType<PriceBandsExceleratorService>().As<ExceleratorServicesBase>().As<PriceBandsExceleratorService>().InstancePerLifetimeScope();
                builder.RegisterType<PriceBandPrint>().AsSelf().As<IItemPrint>().InstancePerLifetimeScope();
                // A single instance handles both selection events, so its lists hold whichever
                // layout a test uses.
                builder.RegisterType<DownloadWizard>().AsSelf().As<IHandleEvent<SingleListDownloadSelectionEvent>>().As<IHandleEvent<SideBySideDownloadSelectionEvent>>()
                    .InstancePerLifetimeScope();
                // Autofac generates an implementation of the aggregate interface whose members are
                // resolved from the container.
                builder.RegisterAggregateService<IS200ExceleratorBaseServiceAggregate>();
                builder.RegisterType<PriceBandsExcelerator>().As<ExceleratorBase>().InstancePerLifetimeScope();
            });
        }
    }
}
