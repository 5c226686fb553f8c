/*
 * Registers with Autofac everything a cash book transaction sheet needs for one header and detail
 * type pair: the shared finance, browse and core modules, the service and browse-metadata classes,
 * each lookup browse the sheet offers, and the printing pieces. The generic arguments pass through
 * to the registered types, so a subclass such as the payments module picks the concrete DTOs and
 * adds its own registrations after calling this Load. Autofac makes the last registration of a
 * service its default, so anything registered here overrides the same service from the modules
 * loaded first.
 */
using System.Linq.Expressions;
using Autofac;
using Autofac.Core;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.CBReceipts.Browses;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Services.CB;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.CashBook;
using Prilelia.Sage200.Server.Types;
using Prilelia.Excelerator.Types;

namespace Prilelia.Excelerator.Sage200.CBReceipts
{
    public class CBCommonObjectBindings<TBase, THeader, TDetail> : Module
        where TBase : ExtendedMainBusinessDTO
        where THeader : CBCommonDTO
        where TDetail : CBReceiptDetailDTO
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new FinanceObjectBindings());
            builder.RegisterModule(new BrowseObjectBindings());
            // Aggregate services are proxies generated from the interface: each property getter
            // resolves the matching service from the container, which bundles many dependencies
            // into one constructor parameter.
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterAggregateService<IS200AddBrowseObjectsParams>();
            builder.RegisterModule(new ExceleratorObjectBindings());

            // PropertiesAutowired also fills settable public properties of the new instance from
            // the container, beyond what the constructor takes.
            builder.RegisterType<CashBookExceleratorService<TBase>>().As<ExceleratorServicesBase>().PropertiesAutowired();
            builder.RegisterType<CbReceiptsAddBrowseObjects<THeader, TDetail>>().As<IAddExcelBrowseMetaData>().PropertiesAutowired();
            builder.RegisterType<Banks<THeader>>();
            builder.RegisterType<BanksBrowseNew>();

            // Built by hand so the browse gets two method-group delegates from the nominal browse
            // services and the fixed name "NominalCodes".
            builder.Register(c => new NominalAccountsForNominalAnalysis<TDetail>(
                c.Resolve<INLBrowseServices>().NominalAccountsByFieldsAsObjects,
                c.Resolve<INLBrowseServices>().GetNominalAccountMetadata,
                c.Resolve<IBrowseExceleratorBaseParams>(), "NominalCodes")
            );

            builder.RegisterType<SalesTaxCodesBrowseGeneric<THeader>>();
            builder.RegisterType<SalesTaxCodesBrowseGeneric<TDetail>>();
            builder.RegisterType<TransactionAnalysises>().PropertiesAutowired();
            builder.RegisterType<Currencies>().PropertiesAutowired();
            builder.RegisterType<Excelerator.Sage200.Browses.CashBook.ProjectItems<TDetail,THeader>>();

            builder.RegisterType<ReceiptPaymentTypes>().PropertiesAutowired();
            builder.RegisterAggregateService<ICashbookAddBrowseObjectsParams<THeader,TDetail>>();
            // The two-argument lambda discards any parameters given at resolve time, so a
            // ProjectCodes request gets the empty name every time; the explicit As keeps the
            // concrete class as the service type.
            builder.Register((c, _) =>
                new global::Prilelia.Excelerator.Sage200.CBReceipts.Browses.ProjectCodes<TDetail>(c.Resolve<IBrowseServiceParams>(), ""))
                .As<global::Prilelia.Excelerator.Sage200.CBReceipts.Browses.ProjectCodes<TDetail>>();

            // For the header type the tax code browse takes an empty name and the enum's default
            // value as its filter, unlike the detail-type registration below.
            builder.Register((c, _) =>
                new Excelerator.Sage200.Browses.TaxCodesBrowseBaseGeneric<THeader>(c.Resolve<IBrowseServiceParams>(), ""
                    , default(TaxCodeFilter)));


            // TypedParameter values reach only constructor parameters of exactly that type, and
            // Autofac skips any the chosen constructor does not take, so browses without a
            // TaxCodeFilter parameter just receive the name.
            builder.RegisterType<TaxCodesBrowseBaseGeneric<TDetail>>()
                .WithParameter(new TypedParameter(typeof(string), "CBBTaxCodes"))
                .WithParameter(new TypedParameter(typeof(TaxCodeFilter), TaxCodeFilter.ExpenseOrTotalOrAdjust));
            builder.RegisterType<Prilelia.Excelerator.Sage200.Browses.NL.CostCentres>()
                .WithParameter(new TypedParameter(typeof(string), "CBBCostCentres"))
                .WithParameter(new TypedParameter(typeof(TaxCodeFilter), TaxCodeFilter.ExpenseOrTotalOrAdjust));
            // Being later, this TransactionAnalysises registration is what resolving that type
            // returns by default, and it carries no property autowiring; the same holds for the
            // second Currencies registration below.
            builder.RegisterType<TransactionAnalysises>()
                .WithParameter(new TypedParameter(typeof(string), "CBBTransactionAnalysises"))
                .WithParameter(new TypedParameter(typeof(TaxCodeFilter), TaxCodeFilter.ExpenseOrTotalOrAdjust));

            builder.RegisterType<Currencies>()
                .WithParameter(new TypedParameter(typeof(string), "CBBCurrencies"))
                .WithParameter(new TypedParameter(typeof(TaxCodeFilter), TaxCodeFilter.ExpenseOrTotalOrAdjust));

            builder.RegisterType<VatableBrowse>()
                .WithParameter(new TypedParameter(typeof(string), "CBBVatableBrowse"))
                .WithParameter(new TypedParameter(typeof(TaxCodeFilter), TaxCodeFilter.ExpenseOrTotalOrAdjust));

            builder.RegisterType<Departments>()
                .WithParameter(new TypedParameter(typeof(string), "CBBDepartments"))
                .WithParameter(new TypedParameter(typeof(TaxCodeFilter), TaxCodeFilter.ExpenseOrTotalOrAdjust));

            builder.RegisterType<BanksForPrint<THeader>>();
            builder.RegisterAggregateService<IDocumentLayoutItemPrintParams>();
            builder.RegisterType<CashBookDocumentLayoutBrowse>().As<IDocumentLayoutBrowse>();
            builder.RegisterType<CBReceiptsItemPrint<THeader>>().As<IItemPrint>();

            // The print selection browse reuses the nominal account delegates, is named
            // "BanksForPrint", and gets a factory that builds fresh data-service arguments, a null
            // first value and false, on each call.
            builder.Register(c => new PrintItemSelection(
                c.Resolve<INLBrowseServices>().NominalAccountsByFieldsAsObjects
                , c.Resolve<INLBrowseServices>().GetNominalAccountMetadata, 
                c.Resolve<IBrowseServiceBaseParams>(),
                "BanksForPrint", () => new NominalAccountsDataServiceArgs(null, false), "https://help.example/articles/#!sage-200-excelerator-online-help-publication/printing"));
        }


    }
}
