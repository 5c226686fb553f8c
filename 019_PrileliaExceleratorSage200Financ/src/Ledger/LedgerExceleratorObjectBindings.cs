/*
 * Autofac module that sets up the lookups and services the invoice modules share. Load adds the
 * browse bindings module and two aggregate services. It exposes the container's IBusinessAPI, cast
 * to the ledger invoice API, and builds each lookup through a lambda. Every lookup name is
 * prefixed with the module type's name, so sales and purchase modules keep separate names.
 * Resolving any of these fails if the registered IBusinessAPI does not implement
 * ILedgerInvoiceAPI<THeader>.
 */
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.Ledger;
using Prilelia.Excelerator.Sage200.Browses.ProjectAccounting;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.UI.Trader;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;

namespace Prilelia.Excelerator.Sage200.Finance.Ledger
{
    /// <summary>
    /// The client bindings shared by the invoice modules (sales and purchase invoices and credit
    /// notes): the services' parameter sets, the ledger API, the transaction enquiry the invoices
    /// are downloaded through, and the line lookups ILedgerAddBrowseObjectsParams names. The
    /// module registers its sheet, trader browse, tax codes, metadata and services on top.
    /// </summary>
    public class LedgerExceleratorObjectBindings<THeader, TDetail> : Module
        where THeader : LedgerDTO where TDetail : LedgerDetailDTO
    {
        /// <summary>
        /// Drives both the name prefixes and the choice of project item ledger.
        /// </summary>
        private readonly ModuleTypeEnum _moduleType;

        public LedgerExceleratorObjectBindings(ModuleTypeEnum moduleType)
        {
            _moduleType = moduleType;
        }

        protected override void Load(ContainerBuilder builder)
        {
            // Enum ToString gives the member name, e.g. ModuleTypeEnum.PLInvoice becomes
            // "PLInvoice", so the enquiry is named "PLInvoiceTransactionEnquiry".
            var prefix = _moduleType.ToString();
            builder.RegisterModule(new BrowseObjectBindings());
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterAggregateService<IDocumentLayoutItemPrintParams>();

            // A direct cast, so a mismatched API throws InvalidCastException when resolved, not at
            // registration. One lambda serves both service types.
            builder.Register(c => (ILedgerInvoiceAPI<THeader>)c.Resolve<IBusinessAPI>())
                .As<ILedgerInvoiceAPI<THeader>>().As<ILedgerAPI>();
            builder.Register(c =>
            {
                var api = c.Resolve<ILedgerInvoiceAPI<THeader>>();
                // The method groups are bound to the api instance resolved for this enquiry.
                return new TransactionEnquiryBrowse(c.Resolve<INewBrowseParams>(), api.GetAllTransactionsForAccount,
                    api.GetTraders, prefix + "TransactionEnquiry", _moduleType);
            });

            // Lambda registrations default to a new instance per resolve, so each consumer gets
            // its own browse.
            builder.Register(c => new ProjectCodes<TDetail>(c.Resolve<IBrowseServiceParams>(), prefix + "ProjectCodes"));
            // Purchase invoice lines carry nominal transaction project items; sales invoice lines
            // sales invoice items.
            builder.Register(c => new LedgerProjectItems<TDetail>(c.Resolve<IBrowseServiceParams>(),
                    _moduleType == ModuleTypeEnum.PLInvoice ? "NL" : "SL", prefix + "ProjectItems"))
                .As<ProjectItems<TDetail>>();
            // Exposed only as NominalAccountsForNominalAnalysis<TDetail>. Asking the container for
            // NominalAccounts<TDetail> itself is not served by this registration.
            builder.Register(c =>
            {
                var nominals = c.Resolve<INLBrowseServices>();
                return new NominalAccounts<TDetail>(nominals.NominalAccountsByFieldsAsObjects, nominals.GetNominalAccountMetadata,
                    c.Resolve<IBrowseExceleratorBaseParams>(), prefix + "NominalCodes");
            }).As<NominalAccountsForNominalAnalysis<TDetail>>();
            // Cost centres and departments are registered as their own concrete types, matching
            // what the line lookup params ask for.
            builder.Register(c => new Browses.NL.CostCentres(c.Resolve<INLBrowseServices>(), c.Resolve<IBrowseServiceBaseParams>(), prefix + "CostCentres"));
            builder.Register(c => new Browses.NL.Departments(c.Resolve<INLBrowseServices>(), c.Resolve<IBrowseServiceBaseParams>(), prefix + "Departments"));
            builder.Register(c => new TransactionAnalysis<TDetail>(c.Resolve<INLBrowseServices>(), c.Resolve<IBrowseServiceBaseParams>(), prefix + "TransactionAnalysis"));
            // Autofac picks the constructor and resolves its arguments from the container.
            builder.RegisterType<DocumentTypesBrowse>();
        }
    }
}
