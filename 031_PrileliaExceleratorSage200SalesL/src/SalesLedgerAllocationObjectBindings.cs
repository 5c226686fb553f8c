/*
 * Configures the Autofac container for sales ledger allocation. It pulls in the finance, browse
 * and core modules, then registers the sales service, validator, metadata source, download and
 * print components, and the browses. Several registrations are factory lambdas that resolve the
 * sales ledger browse services. They hand those services' customer and entry methods to generic
 * browse classes as data and metadata delegates. Autofac makes the last registration of a service
 * its default, so registrations here take precedence over the same service from those modules.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Sage200.Services.LedgerAllocation;
using Prilelia.Excelerator.Sage200.Services.SalesLedgerAllocation;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.CashAllocation;
using Prilelia.Excelerator.Sage200.Browses.Ledger;
using Prilelia.Excelerator.Sage200.Browses.LedgerAllocation;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.SalesLedgerAllocation.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using System.Linq;
namespace Prilelia.Excelerator.Sage200.SalesLedgerAllocation
{
    public class SalesLedgerAllocationObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule<FinanceObjectBindings>();
            builder.RegisterModule<BrowseObjectBindings>();
            builder.RegisterModule<ExceleratorObjectBindings>();
            // Autofac builds a proxy for this interface whose members are resolved from the
            // container, so no hand-written parameter class is needed.
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();

            builder.RegisterType<SalesLedgerAllocationExceleratorService>()
                .As<ExceleratorServicesBase>();

            // Same proxy approach, closed over the sales bank, allocation and detail DTO types
            // that the generic browses below also use.
            builder.RegisterAggregateService<ILedgerAllocationBrowseParams<SalesBankAllocationDTO, SalesAllocationDTO, SalesAllocationDetailDTO>>();

            // Built by hand so the validator is closed over the sales DTO types while its three
            // dependencies still come from the container. Anything asking for
            // `RangeStatusValidator` gets this instance.
            builder.Register((c, y) => new LedgerAllocationRangeStatusValidator<SalesBankAllocationDTO, SalesAllocationDTO, SalesAllocationDetailDTO>
            (
                c.Resolve<ISpreadsheetIO>(),
                c.Resolve<IReadonlyRangeGroupStatusCache>(),
                c.Resolve<IExcelMetaDataCache>()
            )).As<RangeStatusValidator>();

            // One instance per lifetime scope, so components resolved in the same scope share one
            // `Excelerator`.
            builder.RegisterType<Excelerator>()
                .As<ExceleratorBase>()
                .InstancePerLifetimeScope();

            builder.RegisterType<SalesAllocationsAddBrowseObjects>()
                .As<IAddExcelBrowseMetaData>();

            builder.RegisterType<BankBrowseForPrint>()
                .As<IBrowse>();

            builder.Register((c, y) =>
            {
                var p = c.Resolve<ISLBrowseServiceParams>();
                return new SalesLedgerAllocationDownload(c.Resolve<IExceleratorServicesBaseParams>(),
                    c.Resolve<ExceleratorServicesBase>(),
                p.SLBrowseServices,
                c.Resolve<Prilelia.DTO.Base.IProductState>());
            }
            ).As<ILedgerAllocationDownload>();

            // Shared per scope, so the metadata source below gets the same options service as
            // other consumers in that scope.
            builder.RegisterType<SalesAllocationOptionsService>()
                .As<IOptionsConfigurationService>()
                .InstancePerLifetimeScope();

            builder.Register((ctx, p) =>
            {
                // `sageApp` is resolved once, but the lambda reads `SageVersion` on each call, so
                // the metadata source sees the value current at that time.
                var sageApp = ctx.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>();
                return new SalesLedgerAllocationExcelMetadataSource(
               ctx.Resolve<IOptionsConfigurationService>(),
               () => sageApp.SageVersion
               );
            }).As<IExcelMetaDataSource>();

            builder.RegisterType<Banks<SalesBankAllocationDTO>>();

            builder.RegisterType<Sage200.Browses.LedgerAllocation.NominalAccounts<SalesAllocationDTO>>();

            // The `TypedParameter` fills the constructor's string argument with this name. The two
            // registrations below do the same with their own names.
            builder.RegisterType<CostCentres<SalesAllocationDTO>>()
                .WithParameter(new TypedParameter(typeof(string), "SLACostCentres"));

            builder.RegisterType<Departments<SalesAllocationDTO>>()
                .WithParameter(new TypedParameter(typeof(string), "SLADepartments"));

            builder.RegisterType<TransactionAnalysis<LedgerDetailDTO>>()
                .WithParameter(new TypedParameter(typeof(string), "SLATransactionAnalysis"));

            builder.RegisterType<Currencies<SalesAllocationDTO>>();

            // Registered without `As`, so it is exposed as `SLAllocationCustomerBrowse` itself.
            builder.Register(p =>
            {
                var ledgerAllocDown = p.Resolve<ILedgerAllocationDownload>();

                // Forwards the view model's download flag, selected rows and visible fields, plus
                // the index, to the download service, with an empty string as the last argument.
                void afterBrowsePass(BasicBrowseViewModel vm, int idx)
                {
                    ledgerAllocDown.InternalDownloadTradersAllocation(
                        vm.IsDownload, vm.SelectedData.ToList(), vm.CurrentVisibleFields.ToList(), idx, "");
                }

                // The customers and their columns come from the sales ledger browse services.
                var slBrowseServices = p.Resolve<ISLBrowseServiceParams>().SLBrowseServices;
                return new SLAllocationCustomerBrowse(slBrowseServices.CustomersByFieldsAsObjects, slBrowseServices.GetCustomerMetadata, afterBrowsePass, p.Resolve<IBrowseExceleratorBaseParams>());
            }
            );

            builder.Register(p =>
            {
                var ledgerAllocDown = p.Resolve<ILedgerAllocationDownload>();

                var slBrowseServices = p.Resolve<ISLBrowseServiceParams>().SLBrowseServices;
                // Gets no after-browse callback, so selecting rows here does not trigger the
                // traders download.
                return new SLAllocationDownloadBrowse(slBrowseServices.CustomersByFieldsAsObjects, slBrowseServices.GetCustomerMetadata, p.Resolve<IBrowseExceleratorBaseParams>());
            }
            );

            builder.Register(p =>
            {
                var ledgerAllocDown = p.Resolve<ILedgerAllocationDownload>();

                // The outstanding items come from the customer's credit and debit entries; the
                // columns are the detail DTO's own (AllocationDetails reads them).
                var slBrowseServices = p.Resolve<ISLBrowseServiceParams>().SLBrowseServices;
                return new AllocationDetails<SalesAllocationDTO, SalesAllocationDetailDTO>(args =>
                {
                    var entries = slBrowseServices.GetCustomersCreditDebitEntries(args);
                    // Credit entries come first, then debit entries. Both are cast to object
                    // because the browse expects a `List<object>`.
                    return entries.CreditEntries.Concat(entries.DebitEntries).Cast<object>().ToList();
                }, () => new System.Collections.Generic.List<Prilelia.DTO.Base.MetaData.BrowseMetadata>(), p.Resolve<IBrowseExceleratorBaseParams>());
            }
            );

            builder.RegisterAggregateService<IDocumentLayoutItemPrintParams>();

            builder.RegisterType<SLReceiptDocumentLayoutBrowse>()
                .As<IDocumentLayoutBrowse>();

            builder.RegisterType<SalesLedgerAllocationItemPrint>()
                .As<IItemPrint>();

            // Also exposed as its concrete type so it can be resolved directly. For `IBrowse`,
            // this later registration is the default.
            builder.RegisterType<BankBrowseForPrint>()
                .As<IBrowse>()
                .As<BankBrowseForPrint>();

            builder.Register(p =>
            {
                var browseParams = p.Resolve<ISLBrowseServiceParams>();
                // Customer rows and columns come from the sales ledger browse services. The params
                // object is passed too, followed by "CustomerToPrint" and null.
                return new PrintItemSelection(browseParams.SLBrowseServices.CustomersByFieldsAsObjects, browseParams.SLBrowseServices.GetCustomerMetadata,
                    browseParams, "CustomerToPrint", null);
            }
            );
        }
    }
}
