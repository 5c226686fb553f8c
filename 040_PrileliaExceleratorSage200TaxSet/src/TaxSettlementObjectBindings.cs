/*
 * Registers the shared finance, browse and Excelerator modules, then the tax settlement types. The
 * Excelerator and the options service are created once per lifetime scope. The sheet service,
 * metadata source, item print, lookup wiring and the two browses use Autofac's default, a new
 * instance per resolution.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Services.TaxSettlement;
using Prilelia.Excelerator.Sage200.TaxSettlement.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Types.SalesLedger.TaxSettlementCreditNote;

namespace Prilelia.Excelerator.Sage200.TaxSettlement
{
    /// <summary>
    /// The tax settlement module's client bindings: TaxSettlementExcelerator, its sheet service,
    /// layout, options and lookups. 035's TaxSettlement factory loads them with the Standard client
    /// bindings and the tax settlement server bindings (107).
    /// </summary>
    public class TaxSettlementObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule<FinanceObjectBindings>();
            builder.RegisterModule<BrowseObjectBindings>();
            builder.RegisterModule<ExceleratorObjectBindings>();
            // Each aggregate service is a generated implementation of the interface whose
            // properties are supplied from the container.
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterAggregateService<ITaxSettlementAddBrowseObjectsParams>();

            builder.RegisterType<TaxSettlementExcelerator>().As<ExceleratorBase>().InstancePerLifetimeScope();
            builder.RegisterType<TaxSettlementExceleratorService>().As<ExceleratorServicesBase>();
            // One instance per lifetime scope, so the metadata source registered below and the
            // other consumers in that scope read the same options.
            builder.RegisterType<TaxSettlementOptionsService>().As<IOptionsConfigurationService>().InstancePerLifetimeScope();
            builder.Register<IExcelMetaDataSource>(c =>
            {
                // The Sage application is resolved once per metadata source, but SageVersion is
                // read through the delegate each time the source calls it.
                var sageApp = c.Resolve<ISageApplication>();
                return new TaxSettlementExcelMetaDataSource(c.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
            });
            builder.RegisterType<TaxSettlementItemPrint>().As<IItemPrint>();

            builder.RegisterType<TaxSettlementAddBrowseObjects>().As<IAddExcelBrowseMetaData>();
            // Registered as CustomersBrowse, so a request for CustomersBrowse in this container
            // gets the tax settlement customer list.
            builder.Register(c => new TaxSettlementCustomersBrowse(c.Resolve<ISLBrowseServiceParams>())).As<CustomersBrowse>();
            // Registered as its concrete type only, built from the credit note API, the browse
            // parameters and the options service.
            builder.Register(c => new TaxSettlementAllocationDetails(c.Resolve<ITaxSettlementCreditNoteAPI>(),
                c.Resolve<IBrowseExceleratorBaseParams>(), c.Resolve<IOptionsConfigurationService>()));
        }
    }
}
