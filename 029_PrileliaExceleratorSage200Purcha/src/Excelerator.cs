/*
 * Wires up and drives the Sage 200 purchase ledger payments and allocation add-in. The
 * `Excelerator` class supplies supplier-specific settings to the shared ledger-allocation base and
 * adds a supplier download that opens a browse and writes the chosen suppliers' items into the
 * sheet. `ObjectBindings` is an Autofac module that registers the services, browses, metadata
 * source and print objects this add-in resolves. `PurchaseLedgerAllocationAddBrowseObjects`
 * attaches the supplier browse to the Account column and the outstanding-items browse to the
 * detail rows.
 */
using Autofac;
using Autofac.Core;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.CashAllocation;
using Prilelia.Excelerator.Sage200.Browses.Ledger;
using Prilelia.Excelerator.Sage200.Browses.LedgerAllocation;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.PurchaseLedgerAllocation.Browses;
using Prilelia.Excelerator.Sage200.Services.LedgerAllocation;
using Prilelia.Excelerator.Sage200.Services.PurchaseLedgerAllocation;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.PurchaseLedger.Allocation;
using Prilelia.Sage200.Types.Interfaces;
using Prilelia.Wpf.Core;
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Excelerator.UI.ViewModels;
#nullable enable

namespace Prilelia.Excelerator.Sage200.PurchaseLedgerAllocation
{
    /// <summary>
    /// Purchase-ledger form of the ledger-allocation add-in; the base class does the shared work
    /// and this class fills in names, help pages and the supplier download.
    /// </summary>
    public class Excelerator : LedgerAllocationExcelerator<PurchaseAllocationBaseDTO, PurchaseBankAllocationDTO, PurchaseAllocationDTO, PurchaseAllocationDetailDTO>
    {
        /// <summary>
        /// Taken from the aggregate's business API; `Download` calls it to check that enquiry is
        /// enabled in Sage.
        /// </summary>
        private readonly IPurchaseLedgerAllocationAPI _PurchaseLedgerAllocationAPI;
        /// <summary>
        /// One browse instance is kept for the life of this object, so `Download` resets its flags
        /// before each use.
        /// </summary>
        private PLAllocationDownloadBrowse _plAllocationDownloadBrowse;

        public Excelerator(IS200ExceleratorBaseServiceAggregate serviceAggregate, ILedgerAllocationDownload ledgerAllocationDownload, PLAllocationDownloadBrowse plAllocationDownloadBrowse) : base(serviceAggregate, ledgerAllocationDownload)
        {
            // The `as` cast gives null when the business API does not implement the purchase
            // ledger allocation interface.
            _PurchaseLedgerAllocationAPI = serviceAggregate.BusinessAPI as IPurchaseLedgerAllocationAPI;
            _plAllocationDownloadBrowse = plAllocationDownloadBrowse;
        }

        protected override string HelpFileName =>  "Sage200PurchaseLedgerAllocation.html";
        protected override string ProgramName => "Sage200 Purchase Ledger Payments/Allocation Excelerator";
        /// <summary>
        /// Lets the user save the workbook after a post.
        /// </summary>
        protected override bool AllowToSaveFileAfterPost => true;
        protected override string SaveHelpPage => "https://help.example/articles/#!sage-200-excelerator-online-help-publication/purchase-payments-and-allocations-entering-payments";
        protected override string AllocateHelpPage => "https://help.example/articles/#!sage-200-excelerator-online-help-publication/purchase-payments-and-allocations-entering-allocations";
        protected override string OptionsHelpPage => "https://help.example/articles/#!sage-200-excelerator-online-help-publication/purchase-payment-allocation-options";
        protected override string TraderNameToUseInSavedMessage => "Supplier";

        protected override void UpdateSheetAfterSave(IMainBusinessObject batchDTO)
        {}
        /// <summary>
        /// Hands printing to the base class's shared item-print routine.
        /// </summary>
        public void PrintPLTransactionReport()
        {
            InternalPrintItems();
        }

        /// <summary>
        /// Steps run in a fixed order. It checks the Sage permission, then the sheet ranges, then
        /// configures and shows the supplier browse, then downloads the selected rows. An earlier
        /// failure stops the later steps.
        /// </summary>
        public void Download()
        {
            if (!_PurchaseLedgerAllocationAPI.CanEnquire())
            {
                // Reports the refusal through the event publisher rather than throwing, then
                // returns before any browse opens.
                var businessErrorEvent = new BusinessErrorEvent("You cannot download PL Invoice payment(s) because this feature is disabled in Sage. Please contact Sage Administrator. ", "");
                EventPublisher.Publish(businessErrorEvent);
                return;
            }

            // Any result from range validation stops the download before the browse is shown.
            if (ValidateRanges().Any())
            {
                return;
            }

            // The delegate runs when the browse asks for it, not now, so it sees the sheet's row
            // count at that moment. A count of 2 or more allows multi-selection; a count of 1
            // gives single selection.
            _plAllocationDownloadBrowse.UseMultiSelectionDelegate = () => SpreadsheetIOAPI.GetRowCount<PurchaseAllocationDTO>(x => x.Account) > 1;
            _plAllocationDownloadBrowse.IsDownload = true;
            // Clears state a previous fast-entry use of the same browse instance may have left.
            _plAllocationDownloadBrowse.EnteredValue = string.Empty;
            _plAllocationDownloadBrowse.IsFastEntry = false;

            var result = _plAllocationDownloadBrowse.BrowseData();

            // A null result or one with no rows means nothing was chosen, so the sheet is left as
            // it is.
            if (result != null && result.DataRows.Count > 0)
            {
                var browseViewModel = _plAllocationDownloadBrowse.ViewModel;
                // With multi-selection the browse chooses the first row from its clear option;
                // otherwise writing starts at row 1.
                var startingPoint = browseViewModel.IsMultiSelectionAllowed ? _plAllocationDownloadBrowse.GetStartingPoint(browseViewModel.DownloadClearOption) : 1;
                LedgerAllocationDownload.Download(browseViewModel.IsDownload, browseViewModel.SelectedData.ToList(), browseViewModel.CurrentVisibleFields.ToList(), startingPoint);
            }
        }
    }

    /// <summary>
    /// Autofac module holding every registration for this add-in, including the finance, browse and
    /// add-in base modules it depends on.
    /// </summary>
    public class ObjectBindings : Module
    {
        protected override void Load(global::Autofac.ContainerBuilder builder)
        {
            builder.RegisterModule(new FinanceObjectBindings());
            builder.RegisterModule(new global::Prilelia.Excelerator.Sage200.Browses.BrowseObjectBindings());
            builder.RegisterModule(new ExceleratorObjectBindings());

            // Autofac builds a proxy for this interface; each property resolves its service from
            // the container when read.
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();

            builder.RegisterType<PurchaseLedgerAllocationExceleratorService>().As<ExceleratorServicesBase>();

            builder.RegisterAggregateService<ILedgerAllocationBrowseParams<PurchaseBankAllocationDTO, PurchaseAllocationDTO, PurchaseAllocationDetailDTO>>();

            // The range validator is built with a lambda because its constructor needs the
            // spreadsheet IO, range status cache and metadata cache passed in explicitly.
            builder.Register<RangeStatusValidator>((c, _) => new LedgerAllocationRangeStatusValidator<PurchaseBankAllocationDTO, PurchaseAllocationDTO, PurchaseAllocationDetailDTO>(c.Resolve<ISpreadsheetIO>(), c.Resolve<IReadonlyRangeGroupStatusCache>(),
                                                        c.Resolve<IExcelMetaDataCache>()));

            // One `Excelerator` per lifetime scope, so code in the same scope shares the browse it
            // holds.
            builder.RegisterType<Excelerator>().As<ExceleratorBase>().InstancePerLifetimeScope();
            builder.RegisterType<PurchaseLedgerAllocationAddBrowseObjects>().As<IAddExcelBrowseMetaData>();
            builder.RegisterType<PurchaseLedgerAllocationOptionsService>().As<IOptionsConfigurationService>().InstancePerLifetimeScope();

            builder.Register<IExcelMetaDataSource>((ctx, p) =>
            {
                var sageApp = ctx.Resolve<ISageApplication>();
                // Reads the Sage version through a function, so the value is fetched each time the
                // source asks, not once when it is built.
                return new PurchaseLedgerAllocationExcelMetadataSource(ctx.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
            });

            builder.RegisterType<Sage200.Browses.LedgerAllocation.NominalAccounts<PurchaseAllocationDTO>>();
            // The typed string parameter fills the constructor's string argument; the three
            // lookups below each get a different one.
            builder.RegisterType<CostCentres<PurchaseAllocationDTO>>().WithParameter(new TypedParameter(typeof(string), "PLACostCentres"));
            builder.RegisterType<Departments<PurchaseAllocationDTO>>().WithParameter(new TypedParameter(typeof(string), "PLADepartments"));
            builder.RegisterType<TransactionAnalysis<LedgerDetailDTO>>().WithParameter(new TypedParameter(typeof(string), "PLATransactionAnalysis"));
            builder.RegisterType<Currencies<PurchaseAllocationDTO>>();
            builder.RegisterType<Banks<PurchaseBankAllocationDTO>>();
            // Built with the purchase ledger browse services, which it uses to read supplier
            // outstanding entries.
            builder.Register<ILedgerAllocationDownload>((c, _) => new PurchaseLedgerAllocationDownload(c.Resolve<IExceleratorServicesBaseParams>(), c.Resolve<ExceleratorServicesBase>(),c.Resolve<IPLBrowseServices>(), c.Resolve<IProductState>()));
            // The supplier browses read the suppliers and their columns through the purchase ledger
            // browse services.
            builder.Register<PLAllocationDownloadBrowse>((c, _) => new PLAllocationDownloadBrowse(c.Resolve<IPLBrowseServices>().SuppliersByFieldsAsObjects, c.Resolve<IPLBrowseServices>().GetSupplierMetadata,
                 c.Resolve<IBrowseExceleratorBaseParams>()));
            // The supplier browse receives a callback. It downloads the chosen suppliers'
            // allocations, starting at the index the browse passes in.
            builder.Register<PLAllocationSuppliersBrowse>((c, _) =>
            {
                // Resolved once here and captured by the callback, so every download from this
                // browse goes through the same downloader.
                var ledgerAllocationDownload = c.Resolve<ILedgerAllocationDownload>();
                return new PLAllocationSuppliersBrowse(c.Resolve<IPLBrowseServices>().SuppliersByFieldsAsObjects, c.Resolve<IPLBrowseServices>().GetSupplierMetadata,
                    (vm, idx) => ledgerAllocationDownload.InternalDownloadTradersAllocation(vm.IsDownload, vm.SelectedData.ToList(), vm.CurrentVisibleFields.ToList(), idx, ""),
                    c.Resolve<IBrowseExceleratorBaseParams>());
            });
            // The outstanding items come from the supplier's credit and debit entries; the columns
            // are the detail DTO's own (AllocationDetails reads them).
            builder.Register<AllocationDetails<PurchaseAllocationDTO, PurchaseAllocationDetailDTO>>((c, _) =>
            {
                var plBrowseServices = c.Resolve<IPLBrowseServices>();
                // Builds one list from the supplier's credit entries followed by the debit
                // entries, each boxed as object. The metadata function returns an empty list.
                return new AllocationDetails<PurchaseAllocationDTO, PurchaseAllocationDetailDTO>(args =>
                {
                    var entries = plBrowseServices.GetSuppliersCreditDebitEntries(args);
                    return entries.CreditEntries.Concat(entries.DebitEntries).Cast<object>().ToList();
                }, () => new List<Prilelia.DTO.Base.MetaData.BrowseMetadata>(), c.Resolve<IBrowseExceleratorBaseParams>());
            });

            builder.RegisterAggregateService<IDocumentLayoutItemPrintParams>();
            builder.RegisterType<PLPaymentDocumentLayoutBrowse>().As<IDocumentLayoutBrowse>();
            builder.RegisterType<PurchaseLedgerAllocationItemPrint>().As<IItemPrint>();
            builder.RegisterType<BankBrowseForPrint>().As<IBrowse>();
            // Print selection browses suppliers through the same purchase ledger services and
            // passes the key "SupplierToPrint" and null.
            builder.Register<PrintItemSelection>((c, _) => new PrintItemSelection(c.Resolve<IPLBrowseServices>().SuppliersByFieldsAsObjects, c.Resolve<IPLBrowseServices>().GetSupplierMetadata,
                c.Resolve<IBrowseExceleratorBaseParams>(), "SupplierToPrint", null));
        }
    }

    /// <summary>
    /// Connects browses to metadata fields. The Account column opens the supplier browse, and
    /// detail rows use the allocation-details browse.
    /// </summary>
    public class PurchaseLedgerAllocationAddBrowseObjects : LedgerAllocationAddBrowseObjects<PurchaseBankAllocationDTO, PurchaseAllocationDTO, PurchaseAllocationDetailDTO>
    {
        private readonly PLAllocationSuppliersBrowse _supplierBrowse;
        private readonly AllocationDetails<PurchaseAllocationDTO, PurchaseAllocationDetailDTO> _allocationDetails;
        public IPurchaseLedgerAllocationAPI PurchaseLedgerAllocationServerAPI { get; set; }

        public PurchaseLedgerAllocationAddBrowseObjects( 
            ILedgerAllocationBrowseParams<PurchaseBankAllocationDTO, PurchaseAllocationDTO, PurchaseAllocationDetailDTO> allocationBrowseParams,
            PLAllocationSuppliersBrowse supplierBrowse,
            AllocationDetails<PurchaseAllocationDTO, PurchaseAllocationDetailDTO> allocationDetails): base(allocationBrowseParams)
        {
            // Both browses are required; null fails construction at once instead of at first
            // browse.
            _supplierBrowse = supplierBrowse ?? throw new ArgumentNullException(nameof(supplierBrowse));
            _allocationDetails = allocationDetails ?? throw new ArgumentNullException(nameof(allocationDetails));
        }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            // The base call runs first, so the settings and Account assignment below are applied
            // to the list the base has populated.
            base.AddBrowseObjects(exMetaDataList);
            // The supplier browse keeps existing headers and picks only one supplier when opened
            // from the Account column.
            _supplierBrowse.DontClearheaders = true;
            _supplierBrowse.UseMultiSelection = false;
            
            // Replaces the Account field's browse factory so that cell opens the injected supplier
            // browse.
            FindItem<PurchaseAllocationDTO>(x => x.Account, exMetaDataList).BrowseObjectFunc = () => _supplierBrowse;
        }

        protected override IBrowse CreateDetailBrowseObject()
        {
            return _allocationDetails;
        }
    }
}
