/*
 * Drives ledger allocation from a spreadsheet. It loads the sheet into a business object, sends it
 * to the allocation API and writes the returned allocation amounts back into cells. The generic
 * parameters fix the bank, trader-header and detail types, so sheet reads and writes can target
 * the detail AllocateAmount and Outstanding columns and the header Account column. Right-click
 * Allocate and Unallocate on detail rows fill or clear AllocateAmount from Outstanding. On the
 * trader Account range, Allocate instead passes the selected account to the download service.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator;
using Prilelia.Excelerator.Menu;
using Prilelia.Excelerator.Sage200.Services.LedgerAllocation;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Ranges;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Types;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.Sage200.Finance
{
    public abstract class LedgerAllocationExcelerator<TBase, TBank, THeader, TDetail> :
        LedgerAllocationExcelerator
        where TBase : MainBusinessDTO, new()
        where TBank : BankAllocationBaseDTO, new()
        where THeader : TraderAllocationDTO, new()
        where TDetail : AllocationDetailDTO, new()
    {
        /// <summary>
        /// Business API cast from the service aggregate; the constructor subscribes OnProgress to
        /// its Progress event and AutoAllocate sends the sheet through it.
        /// </summary>
        private readonly ILedgerAllocationAPI _proxy;

        public LedgerAllocationExcelerator(IS200ExceleratorBaseServiceAggregate serviceAggregate, ILedgerAllocationDownload ledgerAllocationDownload) : base(serviceAggregate)
        {
            // An explicit cast, so an aggregate whose BusinessAPI does not implement
            // ILedgerAllocationAPI throws InvalidCastException here.
            var proxy = (ILedgerAllocationAPI)serviceAggregate.BusinessAPI;
            LedgerAllocationDownload = ledgerAllocationDownload ?? throw new ArgumentNullException(nameof(ledgerAllocationDownload));

            _proxy = proxy;
            _proxy.Progress += OnProgress;

            // The licensing flag is set only when the same proxy also implements ILicencingAPI;
            // otherwise nothing happens.
            var licence = proxy as ILicencingAPI;

            if (licence != null) licence.IsExcelerator = true;
        }

        /// <summary>
        /// Downloads the traders' outstanding items and opens the allocation of one trader.
        /// </summary>
        protected ILedgerAllocationDownload LedgerAllocationDownload { get; }

        public LedgerAllocationExcelMetaDataSource<TBank, THeader, TDetail> ExcelMetaDataSource { get; set; }

        protected override string DemoMessage
        {
            get
            {
                return $"Demo licences are limited to a maximum of 5 lines. Please obtain a full licence to remove restrictions.{Environment.NewLine}Thank you for using Excelerator Technology.{Environment.NewLine}Prilelia Limited : +44 (0)20 7946 0000";
            }
        }

        /// <summary>
        /// Hides progress first, then picks a message by shape. A missing or empty bank list gives
        /// "No allocation done", and exactly one bank holding one cash item names that account.
        /// Anything else, such as one bank with two cash items, gives the multiple message.
        /// </summary>
        protected override string SavedMessage(IMainBusinessObject result)
        {
            HideProgress();
            var editableList = result.Children as BusinessListBase<TBank>;

            if (editableList == null || editableList.Count == 0) return "No allocation done";

            if (editableList.Count == 1 && editableList[0].CashItems.Count == 1)
            {
                // The cash item must be a TraderAllocationDTO or the cast throws.
                var allocation = (TraderAllocationDTO) editableList[0].CashItems[0];

                return $@"Allocation done for {TraderNameToUseInSavedMessage} '{allocation.Account}' saved.";
            }

            return "Multiple Allocation done.";
        }

        /// <summary>
        /// Runs only after the user confirms. Any exception goes to HandleAppException, and the
        /// finally block hides progress on every path, including a declined confirmation.
        /// </summary>
        public void AutoAllocate()
        {
            try
            {
                if (DisplayYesNoConfirmation("Do you want to continue with Auto Allocation?", AllocateHelpPage))
                {
                    BusinessDTO = ExceleratorServicesBase.LoadSheet();

                    ShowProgress("Auto allocating Ledger...");

                    if (BusinessDTO != null)
                    {
                        // Every cash item is flagged for auto allocation before the object is
                        // sent, so the API allocates all of them.
                        foreach (TBank bank in BusinessDTO.Children)
                        {
                            foreach (var cash in bank.CashItems)
                            {
                                ((TraderAllocationDTO) cash).AutoAllocate = true;
                            }
                        }

                        // BusinessDTO is replaced by the API's result, so the write-back loop
                        // below reads the returned amounts rather than the sheet's.
                        BusinessDTO = _proxy.AutoAllocate(BusinessDTO);

                        var allocated = false;

                        foreach (TBank bank in BusinessDTO.Children)
                        {
                            foreach (TraderAllocationDTO header in bank.CashItems)
                            {
                                foreach (TDetail allocation in header.AllocationDetails)
                                {
                                    // SourceId, converted to an integer, is used as the sheet row
                                    // offset; for example, a SourceId of "7" writes that detail's
                                    // AllocateAmount at offset 7.
                                    SpreadsheetIOAPI.PutValue(Conversions.ToInteger(allocation.SourceId), (TDetail x) => (object) x.AllocateAmount, (double?) allocation.AllocateAmount);
                                    allocated = true;
                                }
                            }
                        }

                        // Alerts only when no detail came back under any bank or header.
                        if (!allocated) HandleAlert("No allocations found");

                    }
                    else HandleAlert("No data found");
                }
            }
            catch (Exception e)
            {
                HandleAppException(e);
            }
            finally
            {
                HideProgress();
            }
        }

        /// <summary>
        /// Assumes at least one bank holding one cash item, because the first cash item's
        /// AllocationsOnly decides the header for the whole result. In allocations-only mode the
        /// results list stays empty. Otherwise it holds one row per cash item, with bank name,
        /// account and reference.
        /// </summary>
        protected override ResultsEvent CreateResultsListViewModelHelper(IMainBusinessObject result, bool isSaved)
        {
            var editableList = result.Children as BusinessListBase<TBank>;

            var isAllocationOnly = ((TraderAllocationDTO) editableList[0].CashItems[0]).AllocationsOnly;

            var viewModel = new ResultsEvent(new List<string> { @"Bank", @"Account", @"Reference" }, isSaved ? SaveHelpPage : ValidationHelpPage);

            if (isAllocationOnly)
            {
                viewModel.Header = isSaved ? @"Allocations Saved" : @"Allocations Validated";
            }
            else
            {
                viewModel.Header = isSaved ? @"Cash Items Saved" : @"Cash Items Validated";

                foreach (var bank in editableList)
                {
                    foreach (TraderAllocationBaseDTO h in bank.CashItems)
                        viewModel.ResultsList.Add(new List<string> { bank.BankName, h.Account, h.Reference });
                }
            }

            return viewModel;
        }

        protected override void AddCustomRightClickOptions(ref List<RightClickContextMenuItem> menuItems,
            List<(int, int)> offsets, ExcelMetaDataField exMetaData, RangeStatus rngStatus)
        {
            // Options are added only for a non-empty selection on a detail-level range,
            // transaction level 3.
            if (offsets.Count <= 0 || exMetaData.TransactionLevel != 3) return;

            // Range sizes are rechecked against the metadata before the status list is read, so
            // RangeSize reflects the current sheet.
            RangeGroupStatusCache.GetData().CheckRangeSizes(ExcelMetaDataCache.GetData());

            var rngStat = RangeGroupStatusCache.GetData().StatusList;

            if (rngStat[ExUtils.GetFullPropertyName<TDetail>(x => (object) x.AllocateAmount)].RangeSize <= 1) return;

            // In each selected block, the first row with a numeric Outstanding decides the label.
            // A missing, blank or zero AllocateAmount gives "Allocate", otherwise "Unallocate".
            // The break stops after one item per block, so several blocks can add several items.
            foreach (var (offset, rowCount) in offsets)
            {
                for (var i = 0; i < rowCount; i++)
                {
                    if (!GetOutstandingAmount(offset + i).HasValue) continue;

                    var val = SpreadsheetIOAPI.GetValue(offset + i, (TDetail x) => (object) x.AllocateAmount);

                    var doUnallocate = val == null || string.IsNullOrWhiteSpace(val.ToString()) ||
                                       double.Parse(val.ToString()) == 0;

                    var menuItemName = doUnallocate ? "Allocate" : "Unallocate";

                    menuItems.Add(new RightClickContextMenuItem(menuItemName, @"Allocate", menuItemName));

                    break;
                }
            }
        }

        /// <summary>
        /// The string argument is not used; both public entry points route to the private Allocate
        /// and differ only in the unallocate flag.
        /// </summary>
        public void Allocate(string value)
        {
            Allocate(false);
        }

        public void Unallocate(string value)
        {
            Allocate(true);
        }

        /// <summary>
        /// Returns null when the Outstanding cell is empty or does not parse as a double, which
        /// callers treat as a row to skip.
        /// </summary>
        private double? GetOutstandingAmount(int offset)
        {
            var val = SpreadsheetIOAPI.GetValue(offset, (TDetail x) => (object) x.Outstanding);

            return val != null && double.TryParse(val.ToString(), out var parsedVal) ? parsedVal : (double?) null;
        }

        /// <summary>
        /// Ranges are validated and the current range browsed before CurrentExcelMeta and the
        /// selection offsets are read.
        /// </summary>
        private void Allocate(bool unAlloc)
        {
            ValidateRanges();

            BrowseAvailableForThisRange();

            // On detail rows, allocate copies Outstanding into AllocateAmount, so 120.5
            // outstanding becomes 120.5 allocated. Rows without a numeric Outstanding are left
            // alone, while unallocate writes an empty string to every selected row.
            if (CurrentExcelMeta.TransactionLevel == 3)
            {
                foreach (var (offset, rowCount) in OffsetsAndRowsSelected)
                {
                    for (var i = 0; i < rowCount; i++)
                    {
                        if (!unAlloc)
                        {
                            var availItem = GetOutstandingAmount(offset + i);

                            if (availItem.HasValue)
                                SpreadsheetIOAPI.PutValue(offset + i, (TDetail x) => (object) x.AllocateAmount, availItem);
                        }
                        else
                            SpreadsheetIOAPI.PutValue(offset + i, (TDetail x) => (object) x.AllocateAmount, string.Empty);
                    }
                }

                return;
            }

            // Any other range must be the trader header Account column, or the call throws.
            if (CurrentExcelMeta.PropertyName.FullName() !=
                ExUtils.GetFullPropertyName<THeader>(x => (object) x.Account))
                throw new Exception(
                    @"Not allowed to allocate on this range. Use trader range for allocation");

            // A blank account does nothing. OffsetInBrowseRange is passed by reference, so the
            // download service can change it.
            var inc = SpreadsheetIOAPI.GetValue(OffsetInBrowseRange, (THeader x) => x.Account)?.ToString();

            if (!string.IsNullOrWhiteSpace(inc))
            {
                LedgerAllocationDownload.Allocate(inc, ref OffsetInBrowseRange, AllocateHelpPage);
            }
        }


        /// <summary>
        /// Relays each API progress description to the progress display.
        /// </summary>
        private void OnProgress(object sender, ProgressEventArgs args)
        {
            ShowProgress(args.Description);
        }
    }
}
