using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Linq.Expressions;
using System.Windows.Forms;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.DataSource;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.DataArgs;
using Prilelia.Excelerator;
using Prilelia.Excelerator.Configuration;
using Prilelia.Excelerator.Extensions;
using Prilelia.Excelerator.Interfaces;
using Prilelia.Excelerator.MetaData;
using Prilelia.Excelerator.Plugin.Types;
using Prilelia.Excelerator.Sage200.LedgerAllocation;
using Prilelia.Excelerator.Sage200.LedgerAllocation.ViewModel;
using Prilelia.Excelerator.Sage200.LedgerAllocation.Views;
using Prilelia.Excelerator.SpreadsheetInterface;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.Core;
using Prilelia.Wpf;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.ViewModels;
using Microsoft.VisualBasic.CompilerServices;
using CustomMessage = Prilelia.Wpf.CustomMessage;
using DownloadArgument = Prilelia.Excelerator.Plugin.Types.DownloadArgument;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxDefaultButton = System.Windows.Forms.MessageBoxDefaultButton;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;
using ResultsListDialog = Prilelia.Wpf.ResultsListDialog;
using ValueType = Prilelia.Excelerator.Configuration.ValueType;

namespace Prilelia.Excelerator.Sage200.Finance
{
    public abstract class LedgerAllocationExcelerator<TBase, TBank, THeader, TDetail> :
        LedgerAllocationExcelerator
        where TBase : MainBusinessDTO, new()
        where TBank : BankAllocationBaseDTO, new()
        where THeader : TraderAllocationDTO, new()
        where TDetail : AllocationDetailDTO, new()
    {
        private readonly ILedgerAllocationAPI _proxy;

        /// <summary>
        /// Subscribes to proxy progress for the object's lifetime, and marks the proxy as used by
        /// Excelerator when it supports licensing.
        /// </summary>
        public LedgerAllocationExcelerator(ILedgerAllocationAPI proxy) : base(proxy)
        {

            _proxy = proxy;
            _proxy.Progress += OnProgress;

            var licence = proxy as ILicencingAPI;

            if (licence != null) licence.IsExcelerator = true;
        }

        public LedgerAllocationExcelMetaDataSource<TBank, THeader, TDetail> ExcelMetaDataSource { get; set; }

        protected abstract (string, string, string, string) GetTraderValues(List<object> trader, List<string> fields);

        protected override object DemoMessage
        {
            get
            {
                return $"Demo licences are limited to a maximum of 5 lines. Please obtain a full licence to remove restrictions.{Environment.NewLine}Thank you for using Excelerator Technology.{Environment.NewLine}Prilelia Limited : +44 (0)20 7946 0000";
            }
        }

        protected override string SavedMessage
        {
            get
            {
                HideProgress();
                // The progress display is hidden here because the save path reads this message
                // when it finishes.
                var editableList = BusinessDTO.Children as BusinessListBase<TBank>;

                if (editableList == null || editableList.Count == 0) return "No allocation done";

                // Naming the account is done only for a single bank with a single cash item.
                // Anything more gives the generic text.
                if (editableList.Count == 1 && editableList[0].CashItems.Count == 1)
                {
                    var allocation = (TraderAllocationDTO) editableList[0].CashItems[0];

                    return $@"Allocation done for {TraderNameToUseInSavedMessage} '{allocation.Account}' saved.";
                }

                return "Multiple Allocation done.";
            }
        }

        protected override void AddExcelMetaData(MetaDataDefinition apiMetadata)
        {
            var index = SpreadsheetIOAPI.ExcelMetaData.Count;
        }

        public override void DefineRanges()
        {
            // The bank-charge array length is read from options before ranges are defined, because
            // the range layout depends on it.
            ExcelMetaDataSource.BankChargesArrayLength =
                OptionsConfigurationProvider.GetIntegerValue(BankChargesArraySize);
            // The old range format is used when forced, or when it is supported and enabled in
            // options.
            DefineRanges(ForcePreviousRanges ||
                         (SupportPreviousRanges &&
                          OptionsConfigurationProvider.GetBooleanValue($@"{nameof(UseOldRangeFormat)}")));
        }

        bool ClearRangeMessage()
        {
            return NonInteractiveMode || CustomMessage.ShowMessage("Do you want to clear the sheet?",
                       "Confirm...",
                       MessageBoxIcon.Question,
                       MessageBoxButtons.YesNo,
                       MessageBoxDefaultButton.Button1) == DialogResult.Yes;
        }

        public override List<ApplicationElement> GetOptions()
        {
            var options = base.GetOptions();

            options.Add(new ApplicationElement
            {
                Description = @"Download outstanding items on account selection?",
                Key = DownloadOnAccountSelection,
                ValueType = ValueType.Bool
            });

            options.Add(new ApplicationElement
            {
                Description = @"Bank charges array size",
                Key = BankChargesArraySize,
                ValueType = ValueType.Int
            });

            return options;
        }

        protected abstract LedgerAllocationCreditDebitDTO GetOutstandingItems(AccountItemsGetDataArgs dataArgs);

        public void AutoAllocate()
        {
            try
            {
                if (CustomMessage.ShowMessage("Do you want to continue with Auto Allocation?",
                        "Confirmation....",
                        MessageBoxIcon.Question,
                        MessageBoxButtons.YesNo,
                        MessageBoxDefaultButton.Button1) == DialogResult.Yes)
                {
                    BusinessDTO = LoadSheet();

                    ShowProgress("Auto allocating Ledger...");

                    if (BusinessDTO != null)
                    {
                        // Every cash item is flagged so the proxy auto-allocates all of them in
                        // one call.
                        foreach (TBank bank in BusinessDTO.Children)
                        {
                            foreach (var cash in bank.CashItems)
                            {
                                ((TraderAllocationDTO) cash).AutoAllocate = true;
                            }
                        }

                        // The proxy returns a new business object that replaces the loaded one.
                        // Write-back reads from the result.
                        BusinessDTO = _proxy.AutoAllocate(BusinessDTO);

                        var allocated = false;

                        foreach (TBank bank in BusinessDTO.Children)
                        {
                            foreach (TraderAllocationDTO header in bank.CashItems)
                            {
                                foreach (TDetail allocation in header.AllocationDetails)
                                {
                                    // SourceID holds the sheet row each detail came from, so
                                    // results returned by the proxy are written back to their own
                                    // rows.
                                    SpreadsheetIOAPI.PutValue(Conversions.ToInteger(allocation.SourceID), (TDetail x) => (object) x.AllocateAmount, (double?) allocation.AllocateAmount);
                                    allocated = true;
                                }
                            }
                        }

                        // This alerts when the proxy returned no detail lines for any cash item.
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

        protected override void DisplaySaveResult(IMainBusinessObject result)
        {
            if (NonInteractiveMode) return;

            var editableList = BusinessDTO.Children as BusinessListBase<TBank>;

            // The mode is taken from the first cash item of the first bank. It assumes every item
            // on the sheet shares it.
            var isAllocationOnly = ((TraderAllocationDTO) editableList[0].CashItems[0]).AllocationsOnly;

            var viewModel = new ResultsListViewModel();

            viewModel.ResultsList = new ObservableCollection<SaveResultItem>();

            var dialog = new ResultsListDialog();

            viewModel.ColumnHeader1 = @"Bank";
            viewModel.ColumnHeader2 = @"Account";
            viewModel.ColumnHeader3 = @"Reference";

            // In allocation-only mode the dialog opens with a header but an empty list.
            if (isAllocationOnly)
            {
                viewModel.Header = @"Allocations Saved";
            }
            else
            {
                viewModel.Header = @"Cash Items Saved";

                foreach (var bank in editableList)
                {
                    foreach (TraderAllocationBaseDTO h in bank.CashItems)
                        viewModel.ResultsList.Add(new SaveResultItem(bank.BankName, h.Account, h.Reference));
                }
            }

            dialog.ShowDialog(viewModel);
        }

        public bool InternalDownloadTradersAllocation(bool fromDownload, List<object> traders,
            List<string> fieldOrder, int index)
        {
            try
            {
                // A fresh download always starts writing at row 1, whatever index the caller
                // passed.
                if (fromDownload) index = 1;

                var accountList = new List<string>();

                var rowIndex = index;

                foreach (IEnumerable<object> trader in traders)
                {
                    (var code, var shortName, var name, var balance) = GetTraderValues(new List<object>(trader), fieldOrder);

                    PopulateHeaderFromTrader(rowIndex, code, shortName, name, balance);

                    accountList.Add(code);

                    rowIndex++;
                }

                // Outstanding items are fetched automatically after a download, or on account
                // selection only when the DownloadOnAccountSelection option is on.
                if (fromDownload ||
                    OptionsConfigurationProvider.GetBooleanValue($@"{DownloadOnAccountSelection}"))
                    InternalAllocate(fromDownload, accountList, index);

                return true;
            }
            catch (Exception)
            {
                HideProgress();
                throw;
            }
        }

        protected void InternalAllocate(bool fromDownload, IEnumerable<string> traders, int index)
        {
            try
            {
                var bDTO = LoadSheet();

                var headers = new List<THeader>();

                var traderList = traders?.ToList() ?? new List<string>();

                // On download the sheet holds freshly fetched data, so the account list is rebuilt
                // from the loaded headers below rather than taken from the caller.
                if (fromDownload) traderList.Clear(); // Make sure it always uses the BDTO accounts, since this is only called after fetching new data

                if (bDTO != null)
                    foreach (TBank editableObject in bDTO.Children)
                    {
                        headers.AddRange(editableObject.CashItems.Cast<THeader>().ToList());
                    }

                // Existing detail lines are dropped so each header is rewritten with just its
                // account fields. The outstanding items are then fetched again per trader.
                headers.ForEach(t => t.AllocationDetails.Clear());

                if (fromDownload)
                    traderList = headers.Select(t => t.Account).ToList();

                // The sheet is cleared only after LoadSheet has read it into headers. Clearing
                // first would leave no accounts to rewrite.
                if (fromDownload)
                    SpreadsheetIOAPI.ClearAllRanges(true);

                if (traderList.Count == 0)
                {
                    CustomMessage.ShowInformation("No trader reference on the sheet to allocate.");
                    return;
                }

                foreach (string trader in traderList)
                {
                    var match = headers.Where(t => t.Account == trader).FirstOrDefault();

                    if (match != null)
                    {
                        // A copy is used so the header write does not move the row counter shared
                        // by the loop.
                        var rowIndex = index;
                        SpreadsheetIOAPI.PutDTOToSheet(match, ref rowIndex);
                    }

                    if (fromDownload ||
                        OptionsConfigurationProvider.GetBooleanValue($@"{DownloadOnAccountSelection}"))
                        InternalAllocate(trader, ref index);

                    // Move to the row after this trader's block. If InternalAllocate(trader, ref
                    // index) wrote rows, it left index on the last of them, so this step gives the
                    // next free row.
                    index++; // From download always the next row after the allocation
                }
            }
            catch (Exception)
            {
                HideProgress();
                throw;
            }
        }

        protected void PopulateHeadersFromTrader(List<object> selectedItems,
            List<string> currentVisibleFields, int startIndex)
        {
            var rowIndex = startIndex;

            (var code, var shortName, var name, var balance) = GetTraderValues(selectedItems, currentVisibleFields);

            PopulateHeaderFromTrader(rowIndex, code, shortName, name, balance);
        }

        protected void PopulateHeaderFromTrader(int rowIndex, string code, string shortName, string name, string balance)
        {
            SpreadsheetIOAPI.PutValue(rowIndex, (THeader x) => x.ShortName, shortName);
            SpreadsheetIOAPI.PutValue(rowIndex, (THeader x) => x.Account, code);
            SpreadsheetIOAPI.PutValue(rowIndex, (THeader x) => x.Name, name);
            SpreadsheetIOAPI.PutValue(rowIndex, (THeader x) => (object) x.AccountBalance, balance);
        }

        protected virtual void PopulateAllocationDetails(ref int rowIndex, TDetail allocation)
        {
            SpreadsheetIOAPI.PutValue(rowIndex, (TDetail x) => x.Reference, allocation.Reference);
            SpreadsheetIOAPI.PutValue(rowIndex, (TDetail x) => x.Type, allocation.Type);
            SpreadsheetIOAPI.PutValue(rowIndex, (TDetail x) => (object) x.TransactionDate, allocation.TransactionDate);
            SpreadsheetIOAPI.PutValue(rowIndex, (TDetail x) => (object) x.DueDate, allocation.DueDate);
            SpreadsheetIOAPI.PutValue(rowIndex, (TDetail x) => (object) x.SecondReference, allocation.SecondReference);
            SpreadsheetIOAPI.PutValue(rowIndex, (TDetail x) => (object) x.Value, (double?) allocation.Value);
            SpreadsheetIOAPI.PutValue(rowIndex, (TDetail x) => (object) x.Outstanding, (double?) allocation.Outstanding);
            SpreadsheetIOAPI.PutValue(rowIndex, (TDetail x) => (object) x.Discount, (double?) allocation.Discount);
            SpreadsheetIOAPI.PutValue(rowIndex, (TDetail x) => (object) x.DiscountDue, allocation.DiscountDue);
            SpreadsheetIOAPI.PutValue(rowIndex, (TDetail x) => (object) x.AllocateAmount, (double?) allocation.AllocateAmount);
            SpreadsheetIOAPI.PutValue(rowIndex, (TDetail x) => x.Query, allocation.Query);
            SpreadsheetIOAPI.PutValue(rowIndex, (TDetail x) => x.Status, allocation.Status);

            // The IsSettledImmediately column is written only when GetSageVersion returns more
            // than 17. A null flag is written as "N".
            if (_proxy.GetSageVersion() > 17)
                SpreadsheetIOAPI.PutValue(rowIndex, (TDetail x) => (object) x.IsSettledImmediately,
                    allocation.IsSettledImmediately.HasValue && allocation.IsSettledImmediately.Value ? "Y" : "N");
        }

        protected override void AddCustomRightClickOptions(ref List<RightClickContextMenuItem> menuItems,
            List<(int, int)> offsets, ExcelMetaDataField exMetaData, RangeStatus rngStatus)
        {
            // Allocate/Unallocate is offered only on detail-level ranges (level 3) with a
            // selection.
            if (offsets.Count <= 0 || exMetaData.TransactionLevel != 3) return;

            SpreadsheetIOAPI.RangeGroupStatus.ValidateRangeSize();

            var rngStat = SpreadsheetIOAPI.RangeGroupStatus.StatusList;

            // An AllocateAmount range of one row or less has no detail lines to toggle, so no menu
            // item is added.
            if (rngStat[Utils.GetFullPropertyName<TDetail>(x => (object) x.AllocateAmount)].RangeSize <= 1) return;

            foreach (var (item1, item2) in offsets)
            {
                for (var i = 0; i < item2; i++)
                {
                    // Rows with no numeric outstanding value are skipped. The first row that has
                    // one decides the label, and break gives one menu item per selected block.
                    if (!GetOutstandingAmount(item1 + i).HasValue) continue;

                    var val = SpreadsheetIOAPI.GetValue(item1 + i, (TDetail x) => (object) x.AllocateAmount);

                    // A blank or zero amount offers Allocate; any other value offers Unallocate.
                    // double.Parse throws on non-numeric text.
                    var doUnallocate = val == null || string.IsNullOrWhiteSpace(val.ToString()) ||
                                       double.Parse(val.ToString()) == 0;

                    var menuItemName = doUnallocate ? "Allocate" : "Unallocate";

                    menuItems.Add(new RightClickContextMenuItem(menuItemName, @"Allocate", menuItemName));

                    break;
                }
            }
        }

        public void Allocate(string value)
        {
            Allocate(false);
        }

        public void Unallocate(string value)
        {
            Allocate(true);
        }

        private double? GetOutstandingAmount(int offset)
        {
            var val = SpreadsheetIOAPI.GetValue(offset, (TDetail x) => (object) x.Outstanding);

            return val != null && double.TryParse(val.ToString(), out var parsedVal) ? parsedVal : (double?) null;
        }

        /// <summary>
        /// Ranges are redefined and checked before the browse offset is read, so the offsets match
        /// the current layout.
        /// </summary>
        private void Allocate(bool unAlloc)
        {
            DefineRanges();

            ValidateRanges();

            BrowseAvailableForThisRange();

            // On detail rows, Allocate copies each row's outstanding amount into AllocateAmount,
            // and rows without one are left alone. Unallocate blanks the cell.
            if (CurrentExcelMeta.TransactionLevel == 3)
            {
                foreach (var (item1, item2) in OffsetsAndRowsSelected)
                {
                    for (var i = 0; i < item2; i++)
                    {
                        if (!unAlloc)
                        {
                            var availItem = GetOutstandingAmount(OffsetInBrowseRange + i);

                            if (availItem.HasValue)
                                SpreadsheetIOAPI.PutValue(OffsetInBrowseRange + i, (TDetail x) => (object) x.AllocateAmount, availItem);
                        }
                        else
                            SpreadsheetIOAPI.PutValue(OffsetInBrowseRange + i, (TDetail x) => (object) x.AllocateAmount, string.Empty);
                    }
                }

                return;
            }

            // Outside detail rows, allocation is only allowed from the header Account range. The
            // active cell's value is used as the trader.
            if (CurrentExcelMeta.PropertyName.FullName() !=
                Utils.GetFullPropertyName<THeader>(x => (object) x.Account))
                throw new Exception(
                    @"Not allowed to allocate on this range. Use trader range for allocation");

            var inc = SpreadsheetIO.GetActiveRangeValue()?.ToString();

            if (!string.IsNullOrWhiteSpace(inc))
            {
                InternalAllocate(inc, ref OffsetInBrowseRange);
            }
        }

        private void InternalAllocate(string trader, ref int index)
        {
            var args = new DownloadArgument
            {
                Parameters = new[] {trader}
            };

            // Handlers may cancel the download or read the trader in Parameters before anything is
            // fetched.
            RaiseStartDownloadingEvent(ref args);

            if (args.Cancel) return;

            ShowProgress("Getting data...");

            var result = GetOutstandingItems(new AllocationGetDataArgs(trader, CreditsOrDebitsEnum.Both, null)
            {
                GetURN = true,
                AbsoluteValues = !SpreadsheetIOAPI.RangeGroupStatus.PropertyExists<THeader>(x => (object) x.Reference)
            });

            if (result == null) return;

            var list = new List<LedgerAllocationDetailViewModel>();

            var vm = new CashAllocationViewModel<LedgerAllocationDetailViewModel>();

            // The mode comes from which ranges the sheet has. A bank range means CashAndAllocate;
            // otherwise it is AllocationOnly.
            vm.CashAllocation = InternalValidateRanges().Item2 == CashAllocationMode.CashAndAllocate;
            // If CashAllocation, then we only want to prompt the cashamount & update the 
            // details once the allocation happens because it only populates the
            // cash if necessary.
            if (vm.CashAllocation)
            {
                // In cash mode the credit entries are not offered. The cash amount takes their
                // place, so only debit entries are listed below.
                PopulateRequiredValueForCashAllocation(vm, index);
            }
            else
            {
                foreach (var detail in result.CreditEntries)
                {
                    list.Add(new LedgerAllocationDetailViewModel(detail) {IsCreditLine = true});
                }
            }

            foreach (var detail in result.DebitEntries)
            {
                list.Add(new LedgerAllocationDetailViewModel(detail) {IsCreditLine = false});
            }

            // Amounts already typed on the sheet for this trader are copied onto the fetched
            // entries, so reopening the dialog keeps earlier choices.
            MapSheetDataWithSage(trader, list);

            vm.Trader = result.AccountReference;
            vm.TraderName = result.AcccountName;
            vm.Allocations = new ObservableCollection<LedgerAllocationDetailViewModel>(list);
            vm.Outstanding = 0.0f;
            vm.IsMandatoryFieldsValid = true;

            HideProgress();

            var sourceTransactions = new CashAllocationForm<LedgerAllocationDetailViewModel>();

            vm.Caption =
                $@"Allocation Entry for account reference: {vm.Trader}({vm.TraderName})";

            // Calls the CalculateDifference so it populates the given amount at first receipt
            vm.CalculateDifference();

            sourceTransactions.ShowDialog(vm);

            if (vm.Result == MessageBoxWindowResult.OK)
            {
                // Handlers of the after-fetch event receive the allocations the user confirmed.
                args.Result = new[] {vm.Allocations};

                RaiseAfterFetchedEvent(ref args);

                var trad = new THeader
                {
                    Account = trader,
                    Name = result.AcccountName,
                    AllocateThisTime = (double) vm.AllocateCashAmountThisTime,
                    CashAmount = (double) vm.CashAmount
                };

                foreach (LedgerAllocationDetailViewModel history in vm.Allocations)
                {
                    // A line is kept when its rounded allocation is at least 0.01 in magnitude,
                    // e.g. 0.004 rounds to 0 and is dropped. With PopulateUnallocatedItems set,
                    // every line is kept.
                    if (Math.Round(Convert.ToDouble(Math.Abs(history.AllocateAmount)), 2) > 0 ||
                        vm.PopulateUnallocatedItems)
                    {
                        var det = history.BaseDto;

                        det.AllocateAmount =
                            Math.Round((decimal) history.AllocateAmount, 2);

                        trad.AllocationDetails.Add(det);
                    }
                }

                // Remember the starting row so we can tell whether PutDTOToSheet wrote anything.
                var ind = index;

                SpreadsheetIOAPI.PutDTOToSheet(trad, ref index);

                // PutDTOToSheet advances index past the rows it wrote. Stepping back one leaves
                // index on the last row written, so the caller's own index++ lands on the next
                // free row. If nothing was written, index is left alone.
                if (ind != index)
                    index--;
            }
        }

        /// <summary>
        /// The cash amount comes from the header row when it parses and rounds to more than 0.
        /// Otherwise the user is asked for one. Cancel, or a value of 0 or less, throws and aborts
        /// the allocation.
        /// </summary>
        private void PopulateRequiredValueForCashAllocation(CashAllocationViewModel<LedgerAllocationDetailViewModel> vm, int index)
        {
            if (!decimal.TryParse(SpreadsheetIOAPI.GetValue(index, (THeader o) => o.CashAmount)?.ToString(), out var cashAmount) || Math.Round(Conversions.ToDouble(cashAmount), 2) <= 0)
            {
                var form = new CashAmountInputForm();

                var vmCashAmount = new CashAmountInputViewModel();

                form.ShowDialog(vmCashAmount);

                if (vmCashAmount.Result == MessageBoxWindowResult.OK && vmCashAmount.CashAmount > 0m)
                {
                    cashAmount = vmCashAmount.CashAmount;
                }
                else
                {
                    throw new Exception("Cash amount required and should be greater than 0.");
                }
            }

            vm.CashAmount = (float)cashAmount;

            // Allocate-this-time defaults to the whole cash amount when the cell is empty,
            // unparsable or not above zero. For example, cash 100 with an empty cell gives 100.
            if (decimal.TryParse(SpreadsheetIOAPI.GetValue(index, (THeader o) => o.AllocateThisTime)?.ToString(), out var allocateNowAmount) && allocateNowAmount > decimal.Zero)
            {
                vm.AllocateCashAmountThisTime = (float)allocateNowAmount;
            }
            else
            {
                vm.AllocateCashAmountThisTime = vm.CashAmount;
            }

            // The bank code is always read from row 1, not from the trader's row. One bank row is
            // expected to serve the sheet.
            var bankCode = SpreadsheetIOAPI.GetValue(1, (TBank o) => o.BankCode)?.ToString();

            if (string.IsNullOrWhiteSpace(bankCode)) throw new Exception("Bank code required.");
        }

        private void MapSheetDataWithSage(string trader, List<LedgerAllocationDetailViewModel> entries)
        {
            var biller =
                SpreadsheetIOAPI.LoadSheet<TBase>();

            if (biller != null && biller.Children.Count > 0)
            {
                foreach (TBank header in biller.Children)
                {
                    foreach (THeader tHeader in header.Children)
                    {
                        // Only headers for this trader that already have detail lines are matched.
                        if (tHeader.Account == trader && tHeader.AllocationDetails.Count > 0)
                        {
                            foreach (TDetail allocation in tHeader.AllocationDetails)
                            {
                                // A detail needs a non-zero amount and a reference to be matched
                                // to an entry.
                                if (allocation.AllocateAmount != null &&
                                    allocation.AllocateAmount != decimal.Zero &&
                                    !string.IsNullOrWhiteSpace(allocation.Reference))
                                {
                                    foreach (var entry in entries)
                                    {
                                        // Positive sheet amounts go to debit entries and negative
                                        // ones to credit entries with the same reference. Credits
                                        // are therefore carried as negative amounts.
                                        if (allocation.AllocateAmount > decimal.Zero &&
                                            entry.InvoiceNumber == allocation.Reference && !entry.IsCreditLine)
                                        {
                                            entry.AllocateAmount = (float) allocation.AllocateAmount.Value;
                                        }
                                        else if (allocation.AllocateAmount < decimal.Zero &&
                                                 entry.InvoiceNumber == allocation.Reference && entry.IsCreditLine)
                                        {
                                            entry.AllocateAmount = (float) allocation.AllocateAmount.Value;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        public override IList<ErrorMessageDTO> NewValidateRanges()
        {
            return InternalValidateRanges().validationResult;
        }

        private ErrorMessageDTO CreateError<T>(Expression<Func<T, object>> expression, string description)
        {
            return new ErrorMessageDTO(Utils.GetFullPropertyName(expression), description);
        }

        /// <summary>
        /// This works out the mode from the ranges present and returns its errors. If any errors
        /// exist, a warning naming the mode comes first, with "assumed" added when the mode was
        /// inferred rather than forced.
        /// </summary>
        protected (IList<ErrorMessageDTO> validationResult, CashAllocationMode cashAllocationMode) InternalValidateRanges(
            CashAllocationMode? forceAllocationMode = null)
        {
            var result = (validationResult: new List<ErrorMessageDTO>(), cashAllocationMode: default(CashAllocationMode));

            var hasBankRange = RangeGroupStatus.PropertyExists<TBank>(x => (object) x.BankName) ||
                               RangeGroupStatus.PropertyExists<TBank>(x => (object) x.BankCode);

            if (!RangeGroupStatus.PropertyExists((THeader x) => x.Account))
            {
                result.validationResult.Add(CreateError((THeader x) => x.Account, "You must add an account range"));
            }

            // A forced mode is kept unless a bank range is present. In that case the mode becomes
            // CashAndAllocate, or it is an error when AllocationOnly was forced.
            if (forceAllocationMode.HasValue) result.cashAllocationMode = forceAllocationMode.Value;

            var forceAllocateOnly = forceAllocationMode.HasValue &&
                                    forceAllocationMode.Value == CashAllocationMode.AllocationOnly;

            if (hasBankRange)
            {
                if (forceAllocateOnly)
                {
                    result.validationResult.Add(CreateError((TBank x) => (object) x.BankCode,
                        "Bank ranges are not used when allocating"));
                }
                else
                {
                    result.cashAllocationMode = CashAllocationMode.CashAndAllocate;
                    // Setting this counts the mode as decided rather than assumed when the warning
                    // text is built.
                    forceAllocationMode = result.cashAllocationMode;
                }
            }
            else if (forceAllocationMode.HasValue && forceAllocationMode.Value == CashAllocationMode.CashAndAllocate)
            {
                result.validationResult.Add(CreateError((TBank x) => (object) x.BankCode,
                    "A Bank code range is required if receiving cash"));
            }
            else
            {
                // With no bank range and no forced cash mode, allocation-only is taken as the
                // default.
                forceAllocateOnly = true;
                result.cashAllocationMode = CashAllocationMode.AllocationOnly;
            }

            // Allocation-only needs detail references and no cash reference or bank-charge ranges.
            // Cash mode needs a cash reference and a cash amount range.
            if (forceAllocateOnly)
            {
                if (RangeGroupStatus.PropertyExists((THeader x) => x.Reference))
                {
                    result.validationResult.Add(CreateError((THeader x) => x.Reference,
                        "You should not have a cash reference range present to allocate"));
                }

                if (!RangeGroupStatus.PropertyExists((TDetail x) => x.Reference))
                {
                    result.validationResult.Add(CreateError((TDetail x) => x.Reference,
                        "There must be a CashItems Reference range present to allocate"));
                }

                // Any Bank Charges need to be added as a row
                if (RangeGroupStatus.PropertyExists((BankChargeDTO x) => x.AccountReference))
                {
                    result.validationResult.Add(CreateError((BankChargeDTO x) => x.AccountReference,
                        "You cannot save bank charges when allocating"));
                }
            }
            else
            {
                if (!RangeGroupStatus.PropertyExists((THeader x) => x.Reference))
                {
                    result.validationResult.Add(CreateError((THeader x) => x.Reference,
                        "You must have a cash reference range present to allocate"));
                }

                if (!RangeGroupStatus.PropertyExists((THeader x) => (object) x.CashAmount))
                {
                    result.validationResult.Add(CreateError((THeader x) => x.Reference,
                        "You must have a cash amount range present to allocate"));
                }
            }

            // The mode warning is put ahead of the errors so the user sees which layout the checks
            // assumed.
            if (result.validationResult.Count > 0)
            {
                var message = result.cashAllocationMode == CashAllocationMode.AllocationOnly
                    ? @"Allocation mode"
                    : @"Cash Receipt mode";

                if (!forceAllocationMode.HasValue) message += @" assumed";

                var warnings = new List<ErrorMessageDTO>();

                warnings.Add(new WarningMessageDTO
                {
                    MessageId = "AllocationModeMessage",
                    Description = message
                });

                warnings.AddRange(result.validationResult);

                result.validationResult = warnings;
            }

            return result;
        }

        private bool IsCashAllocation()
        {
            // Any bank, cash reference or cash amount range marks the sheet as a cash layout.
            if (!RangeGroupStatus.PropertyExists<TBank>(x => (object) x.BankCode) &&
                !RangeGroupStatus.PropertyExists<TBank>(x => (object) x.BankName) &&
                !RangeGroupStatus.PropertyExists<THeader>(x => (object) x.Reference) &&
                !RangeGroupStatus.PropertyExists<THeader>(x => (object) x.CashAmount)) return false;

            return true;
        }

        private bool ShowConfirmationWindow()
        {
            // True only when no ranges have been defined on the sheet.
            return RangeGroupStatus.StatusList.Count == 0;
        }

        public override void ValidateRanges()
        {
            // Ranges are redefined first so validation sees the current option values.
            DefineRanges();

            SpreadsheetAPI.ValidateRanges();
        }

        private void OnProgress(object sender, ProgressEventArgs args)
        {
            ShowProgress(args.Description);
        }
    }
}
