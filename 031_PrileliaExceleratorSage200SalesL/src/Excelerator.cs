/*
 * Specialises the generic ledger allocation tool for sales-ledger receipts and allocations. It
 * supplies the help pages, program name and save behaviour that the base class asks for, and
 * writes the allocated amount back to the sheet after a save. Download checks the enquiry
 * permission on the business API that the constructor casts, then validates the ranges, then
 * configures the shared download browse and passes the selected rows to the download service. The
 * browse properties must be set before BrowseData so that the browse opens in download mode with
 * an empty entered value.
 */
using Autofac;
using Autofac.Events;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Services;
using Prilelia.Excelerator.Sage200.SalesLedgerAllocation.Browses;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using Prilelia.Sage200.Types.Interfaces;
using System.Linq;
using System.Windows;
using Prilelia.Excelerator.Types.Enums;

namespace Prilelia.Excelerator.Sage200.SalesLedgerAllocation
{
    public class Excelerator : LedgerAllocationExcelerator<SalesAllocationBaseDTO, SalesBankAllocationDTO, SalesAllocationDTO,
        SalesAllocationDetailDTO>
    {
        private readonly Browses.SLAllocationDownloadBrowse _slAllocationDownloadBrowse;
        private readonly Prilelia.Sage200.Finance.Types.SalesLedger.Allocation.ISalesLedgerAllocationAPI _salesLedgerAllocationAPI;

        public Excelerator(IS200ExceleratorBaseServiceAggregate serviceAggregate,
            Finance.ILedgerAllocationDownload ledgerAllocationDownload,
            Browses.SLAllocationDownloadBrowse slAllocationDownloadBrowse
        )
            : base(serviceAggregate, ledgerAllocationDownload)
        {
            // Download calls CanEnquire on this field, so the aggregate's BusinessAPI must
            // implement the sales-ledger allocation interface.
            this._salesLedgerAllocationAPI = serviceAggregate.BusinessAPI as
                Prilelia.Sage200.Finance.Types.SalesLedger.Allocation.ISalesLedgerAllocationAPI;

            _slAllocationDownloadBrowse = slAllocationDownloadBrowse;
        }

        protected override string HelpFileName
        {
            get { return "Sage200SalesLedgerAllocation.html"; }
        }

        protected override string ProgramName
        {
            get { return "Sage200 Sales Ledger Receipts/Allocation Excelerator"; }
        }

        protected override string OptionsHelpPage
        {
            get { return "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/SL-Receipts-Allocation-Option"; }
        }

        protected override string AllocateHelpPage
        {
            get { return "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/SL-Receipts-Allocation-Allocate"; }
        }

        protected override string SaveHelpPage
        {
            get { return "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/SL-Receipts-Allocation-Saving"; }
        }

        protected override bool AllowToSaveFileAfterPost
        {
            get { return true; }
        }

        protected override string TraderNameToUseInSavedMessage
        {
            get { return "Customer"; }
        }

        /// <summary>
        /// Assumes the batch is a SalesAllocationBaseDTO, since the cast throws otherwise, and that
        /// both nested lists hold at least one item, because only their first entries are read.
        /// </summary>
        protected override void UpdateSheetAfterSave(DTO.Base.Core.IMainBusinessObject batchDTO)
        {
            var batch = (SalesAllocationBaseDTO) batchDTO;
            
            // The row's SourceId, narrowed to int, picks the sheet row that receives
            // AllocateThisTime.
            SpreadsheetIOAPI.PutValue<SalesAllocationDTO>(
                (int) batch.TraderAllocationList[0].TraderAllocationList[0].SourceId,
                x => x.AllocateThisTime,
                batch.TraderAllocationList[0].TraderAllocationList[0].AllocateThisTime);

        }

        public void PrintSLTransactionReport()
        {
            // Printing is handled entirely by the base class routine.
            this.InternalPrintItems();
        }

        public void Download()
        {
            // When enquiry is disabled, a business error event is published and nothing is
            // downloaded.
            if (!this._salesLedgerAllocationAPI.CanEnquire())
            {
                var businessError = new Prilelia.Excelerator.Types.Events.BusinessErrorEvent(
                    "You cannot download SL Invoice receipt(s) because this feature is disabled in Sage. Please contact Sage Administrator. ",
                    "");
                EventPublisher.Publish(businessError);
                return;
            }

            // ToList evaluates the validation once, and any message stops the download; this
            // method does not report the messages itself.
            var errorMessages = this.ValidateRanges().ToList();
            if (errorMessages.Any())
            {
                return;
            }

            // The browse evaluates this delegate later, so it sees the row count at that point:
            // two Account rows allow multi-selection, one does not.
            this._slAllocationDownloadBrowse.UseMultiSelectionDelegate = () =>
                this.SpreadsheetIOAPI.GetRowCount<SalesAllocationDTO>(x => x.Account) > 1;

            this._slAllocationDownloadBrowse.IsDownload = true;
            this._slAllocationDownloadBrowse.EnteredValue = string.Empty;
            this._slAllocationDownloadBrowse.IsFastEntry = false;
            var slAllocationDownloadBrowseData = _slAllocationDownloadBrowse.BrowseData();
            
            if (slAllocationDownloadBrowseData != null && slAllocationDownloadBrowseData.DataRows.Count > 0)
            {
                var viewModel = _slAllocationDownloadBrowse.ViewModel;
                // With multi-selection, the browse derives the first row from the clear option;
                // otherwise writing starts at row 1.
                int startingPoint = viewModel.IsMultiSelectionAllowed ? _slAllocationDownloadBrowse.GetStartingPoint(viewModel.DownloadClearOption) : 1;
                // SelectedData must be a SynchronizedObservableCollection of object, or the cast
                // throws.
                this.LedgerAllocationDownload.Download(viewModel.IsDownload, ((Wpf.Core.SynchronizedObservableCollection<object>)viewModel.SelectedData).ToList(), viewModel.CurrentVisibleFields.ToList(),
                    startingPoint);
            }

        }
    }

}
