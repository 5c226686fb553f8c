/*
 * Writes trader account headers and their outstanding ledger items into spreadsheet ranges, and
 * runs an allocation dialog whose result is written back as a trader row with its allocation
 * details. Subclasses supply how a trader's values are read from a selected item (GetTraderValues)
 * and how outstanding credits and debits are fetched (GetOutstandingItems). Everything else goes
 * through the injected spreadsheet API, range cache, options service and event publisher.
 * InternalDownloadTradersAllocation writes headers and may hand off to the list Allocate, which
 * loads the sheet, picks the trader rows and calls the single-trader Allocate for each, sharing
 * one advancing row index. Download instead writes each trader's outstanding items from its header
 * row onward, bounded by the size of range group 2.
 */
namespace Prilelia.Excelerator.Sage200.Finance
{
	using Prilelia.DTO.Base;
	using Prilelia.Excelerator.Core;
	using Prilelia.Excelerator.Sage200.Services.LedgerAllocation;
	using Prilelia.Excelerator.Sage200.Types.LedgerAllocation;
	using Prilelia.Excelerator.Sage200.UI.LedgerAllocation;
	using Prilelia.Excelerator.Types.Events;
	using Prilelia.Excelerator.Types.Interfaces;
	using Prilelia.Excelerator.Types.Plugin;
	using Prilelia.Excelerator.Types.Ranges;
	using Prilelia.Excelerator.UI;
	using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
	using Prilelia.Sage200.Finance.Types.Browse;
	using System;
	using System.Collections.Generic;
	using System.Linq;
	using System.Linq.Expressions;
	using Prilelia.Excelerator.Sage200.UI;
	using Autofac.Events;


	/// <summary>
	/// TBase is the loaded sheet root, TBank its child rows, THeader the trader rows beneath a bank
	/// and TDetail the allocation lines beneath a trader; the casts in Allocate and
	/// MapSheetDataWithSage rely on this nesting.
	/// </summary>
	public abstract class LedgerAllocationDownload<TBase, TBank, THeader, TDetail> : ILedgerAllocationDownload
		where TBase : MainBusinessDTO, new()
		where TBank : BankAllocationBaseDTO, new()
		where THeader : TraderAllocationDTO, new()
		where TDetail : AllocationDetailDTO, new()
	{

		protected readonly IOptionsConfigurationService OptionsConfigurationService;
		private readonly ExceleratorServicesBase _exceleratorServicesBase;
		protected readonly ISpreadsheetIOAPI SpreadsheetIOAPI;
		protected readonly IEventPublisher EventPublisher;
		protected readonly IReadonlyRangeGroupStatusCache RangeGroupStatusCache;
		private readonly IProductState _productState;

        public LedgerAllocationDownload(IExceleratorServicesBaseParams servicesBaseParams,
			ExceleratorServicesBase exceleratorServicesBase, IProductState productState)
		{
			// Each dependency taken from servicesBaseParams is rejected when null, so the instance
			// never holds a null service.
			_exceleratorServicesBase = exceleratorServicesBase ?? throw new ArgumentNullException("exceleratorServicesBase");
			OptionsConfigurationService = servicesBaseParams.OptionsConfigurationService ?? throw new ArgumentNullException("OptionsConfigurationService");
			EventPublisher = servicesBaseParams.EventPublisher ?? throw new ArgumentNullException("EventPublisher");
			SpreadsheetIOAPI = servicesBaseParams.SpreadsheetIOAPI ?? throw new ArgumentNullException("SpreadsheetIOAPI");
			RangeGroupStatusCache = servicesBaseParams.RangeGroupStatusCache ?? throw new ArgumentNullException("RangeGroupStatusCache");
			// productState is kept without a null check and is only passed on to set the owner
			// window of the dialogs.
			_productState = productState;
		}


		public bool InternalDownloadTradersAllocation(bool fromDownload, List<object> traders, List<string> fieldOrder, int index, string allocateHelpPage)
		{
			try
			{
				// A download always starts writing at the first row, whatever index the caller
				// passed.
				if (fromDownload)
				{
					index = 1;
				}

				// Collects the account references in sheet order so they can be handed to Allocate
				// after all headers are written.
				var accounts = new List<string>();
				var startingRow = index;
				foreach (var trader in traders)
				{
					// Each trader is expected to be an IEnumerable<object> of field values whose
					// order matches fieldOrder; any other type throws InvalidCastException here.
					var (reference, shortName, name, accountBalance, currencyCode) =
						GetTraderValues(new List<object>((IEnumerable<object>)trader), fieldOrder);

					// Traders go on consecutive rows: with index 1 and three traders, headers land
					// on rows 1, 2 and 3.
					PopulateHeaderFromTrader(startingRow, reference, shortName, name, accountBalance, currencyCode);

					accounts.Add(reference);
					startingRow++;
				}

				// Allocation follows only for a download or when the DownloadOnAccountSelection
				// option is on; otherwise just the headers are written. With fromDownload,
				// Allocate discards this account list and rebuilds it from the traders loaded from
				// the sheet.
				if (fromDownload || OptionsConfigurationService.GetBooleanValue("DownloadOnAccountSelection"))
				{
					// index, not startingRow, is passed so allocation starts again at the first
					// header row.
					Allocate(fromDownload, accounts, index, allocateHelpPage);
				}

				return true;

			}
			catch (Exception)
			{
				// Published before rethrowing so the progress display is updated even when the
				// call fails.
				EventPublisher.Publish(new ShowProgressEvent());
				throw;
			}
		}

		public bool Download(bool fromDownload, List<object> traders, List<string> fieldOrder, int idx)
		{
			try
			{
				foreach (var x in traders)
				{
					// origin records where this trader started so a trader with no items can still
					// be given its own row.
					var origin = idx;
					var (reference, shortName, name, accountBalance, currencyCode) =
						GetTraderValues(new List<object>((IEnumerable<object>)x), fieldOrder);

					// The header and the first outstanding item are written at the same idx, so
					// they share a row.
					PopulateHeaderFromTrader(idx, reference, shortName, name, accountBalance, currencyCode);

					// When THeader.Reference is not mapped in the ranges, both credits and debits
					// are fetched; when it is mapped, only debits are.
					var creditsOrDebits = HasNoReference()
						? CreditsOrDebitsEnum.DebitsAndCredits
						: CreditsOrDebitsEnum.DebitsOnly;


					var dataArgs = new AllocationGetDataArgs(reference, creditsOrDebits, null);
					var outstandingItems = GetOutstandingItems(dataArgs);

					int outStandingLength = 0;

					int outStandingWritten = 0;
					int returningValue = idx;

					// Group 2's size caps how many rows may be written; if group 2 is absent the
					// cap stays 0, and any item then throws while idx is at least 1.
					var rgs = RangeGroupStatusCache.GetData();

					if (rgs.GroupSizes.ContainsKey(2))
						outStandingLength = rgs.GroupSizes[2];
					foreach (var creditEntry in outstandingItems.CreditEntries)
					{
						// The check uses the row this trader started on plus the items written so
						// far: starting at row 1 with a group size of 3, rows 1, 2 and 3 are
						// written and a fourth item throws because 1 + 3 > 3.
						if (returningValue + outStandingWritten > outStandingLength)
							throw new Exception($"Number of data excced range size {outStandingLength}");

						// idx is passed by ref and is also incremented below, so each item moves
						// on at least one row.
						SpreadsheetIOAPI.PutDTOToSheet(creditEntry, ref idx);
						outStandingWritten++;
						idx++;
					}
					foreach (var debitEntry in outstandingItems.DebitEntries)
					{
						if (returningValue + outStandingWritten > outStandingLength)
							throw new Exception($"Number of data excced range size {outStandingLength}");
						SpreadsheetIOAPI.PutDTOToSheet(debitEntry, ref idx);
						outStandingWritten++;
						idx++;
					}
					// A trader with no outstanding items still takes one row, so the next trader's
					// header does not overwrite this one.
					if (origin == idx)
					{
						idx++;
					}
				}

				// Returns true on every path that does not throw.
				return true;

			}
			catch (Exception)
			{
				EventPublisher.Publish(new ShowProgressEvent());
				throw;
			}
		}

		public void Allocate(bool fromDownload, IEnumerable<string> traders, int index, string allocateHelpPage)
		{
			try
			{
				// The sheet is loaded before any clearing, so the trader rows already on the sheet
				// survive in memory even after ClearAllRanges below.
				var data = _exceleratorServicesBase.LoadSheet();
				var traderDetails = new List<THeader>();

				// A null traders argument is treated as an empty list.
				var traderList = traders?.ToList();
				if (traderList == null)
				{
					traderList = new List<string>();
				}

				//if auto download, clear trader
				if (fromDownload)
				{
					traderList.Clear();
				}

				if (data != null)
				{
					// The explicit foreach casts each child to TBank and Cast<THeader> casts each
					// cash item; a child or item of another type throws InvalidCastException.
					foreach (TBank td in data.Children)
					{
						//get traders on sheet if banks retrieved.
						traderDetails.AddRange(td.CashItems.Cast<THeader>().ToList());
					}
				}

				// Existing allocation lines are dropped so that only the header is rewritten
				// before each trader's allocation.
				traderDetails.ForEach(t => t.AllocationDetails.Clear());

				//if from download - repopulate traders from retrieved list since there wont be traders on the same
				if (fromDownload)
				{
					// For a download, the trader list becomes every account found on the sheet, in
					// sheet order, including duplicates.
					traderList = traderDetails.Select(t => t.Account).ToList();
				}

				if (fromDownload)
				{
					// Ranges are cleared only after traderDetails has been captured, so the
					// headers can be written back on a clean sheet.
					SpreadsheetIOAPI.ClearAllRanges(true);
				}

				// An empty list, whether nothing was passed or the sheet held no traders, ends
				// with a confirmation message rather than an exception.
				if (traderList.Count == 0)
				{
					EventPublisher.Publish(new DisplayConfirmationEvent("No trader reference on the sheet to allocate."));
					return;
				}

				// An account with no matching row on the sheet still goes through allocation; only
				// its header rewrite is skipped.
				foreach (var trader in traderList)
				{
					//populate trader here
					var thisTrader = traderDetails.Where(t => t.Account == trader).FirstOrDefault();

					if (thisTrader != null)
					{
						// A copy of index is passed so writing the header does not move the row
						// used for this trader's allocation.
						var headerIndex = index;
						SpreadsheetIOAPI.PutDTOToSheet(thisTrader, ref headerIndex);
					}

					//checks for download
					if (fromDownload || OptionsConfigurationService.GetBooleanValue("DownloadOnAccountSelection"))
					{
						// The single-trader Allocate may move index past the rows it writes and
						// leaves it on the last of them.
						Allocate(trader, ref index, allocateHelpPage);
					}

					// Steps to the next free row for the next trader.
					index++;
				}
			}
			catch (Exception)
			{
				EventPublisher.Publish(new ShowProgressEvent());
				throw;
			}
		}

		protected void PopulateHeadersFromTrader(List<object> selectedItems, List<string> currentVisibleFields, int startIndex)
		{
			// Writes the header for one selected item at startIndex, using the same mapping as the
			// download paths.
			var index = startIndex;

			var (reference, shortName, name, accountBalance, currencyCode) =
					GetTraderValues(selectedItems, currentVisibleFields);

			PopulateHeaderFromTrader(index, reference, shortName, name, accountBalance, currencyCode);
		}

		protected abstract (string code, string shortName, string name, string balance, string currency) GetTraderValues(List<object> trader, List<string> fields);

		protected void PopulateHeaderFromTrader(int rowIndex, string code, string shortName, string name, string balance, string currency)
		{
			// Each value is written to the cell of the named THeader property on rowIndex; no row
			// is added or moved.
			SpreadsheetIOAPI.PutValue<THeader>(rowIndex, x => x.ShortName, shortName);
			SpreadsheetIOAPI.PutValue<THeader>(rowIndex, x => x.Account, code);
			SpreadsheetIOAPI.PutValue<THeader>(rowIndex, x => x.Name, name);
			SpreadsheetIOAPI.PutValue<THeader>(rowIndex, x => x.AccountBalance, balance);
			SpreadsheetIOAPI.PutValue<THeader>(rowIndex, x => x.ChequeCurrency, currency);
		}

		protected virtual void PopulateAllocationDetails(ref int rowIndex, TDetail allocation)
		{
			//write allocation
			SpreadsheetIOAPI.PutValue<TDetail>(rowIndex, x => x.Reference, allocation.Reference);
			// Decimal amounts are written as double? so a null amount stays null on the sheet.
			SpreadsheetIOAPI.PutValue<TDetail>(rowIndex, x => x.Type, allocation.Type);
			SpreadsheetIOAPI.PutValue<TDetail>(rowIndex, x => x.TransactionDate, allocation.TransactionDate);
			SpreadsheetIOAPI.PutValue<TDetail>(rowIndex, x => x.DueDate, allocation.DueDate);
			SpreadsheetIOAPI.PutValue<TDetail>(rowIndex, x => x.SecondReference, allocation.SecondReference);
			SpreadsheetIOAPI.PutValue<TDetail>(rowIndex, x => x.Value, (double?)allocation.Value);
			SpreadsheetIOAPI.PutValue<TDetail>(rowIndex, x => x.Outstanding, (double?)allocation.Outstanding);
			SpreadsheetIOAPI.PutValue<TDetail>(rowIndex, x => x.Discount, (double?)allocation.Discount);
			SpreadsheetIOAPI.PutValue<TDetail>(rowIndex, x => x.DiscountDue, allocation.DiscountDue);
			SpreadsheetIOAPI.PutValue<TDetail>(rowIndex, x => x.AllocateAmount, (double?)allocation.AllocateAmount);
			SpreadsheetIOAPI.PutValue<TDetail>(rowIndex, x => x.Query, allocation.Query);
			SpreadsheetIOAPI.PutValue<TDetail>(rowIndex, x => x.Status, allocation.Status);

			// A null IsSettledImmediately is treated as false and written as N.
			var isSettledImmediatelyValue = (allocation.IsSettledImmediately ?? false) ? "Y" : "N";
			SpreadsheetIOAPI.PutValue<TDetail>(rowIndex, x => x.IsSettledImmediately, isSettledImmediatelyValue);
		}

        public void Allocate(string trader, ref int index, string allocateHelpPage)
        {
            // Subscribers to BeforeFetchEvent receive the trader in Parameters and can set Cancel
            // to stop the allocation before any data is fetched.
            var eventArgs = new DownloadArgument { Parameters = new[] { trader } };
            EventPublisher.Publish(new BeforeFetchEvent(eventArgs));
            if (eventArgs.Cancel)
            {
                return;
            }
            EventPublisher.Publish(new ShowProgressEvent("Getting data..."));
            LedgerAllocationDownload<TBase, TBank, THeader, TDetail> ldownload = (LedgerAllocationDownload<TBase, TBank, THeader, TDetail>)this;
            // GetURN is requested, and values are fetched as absolute amounts when
            // THeader.Reference is not mapped in the ranges.
            var dataArgs = new AllocationGetDataArgs(trader, CreditsOrDebitsEnum.DebitsAndCredits, null)
            {
                GetURN = true,
                AbsoluteValues = !RangeGroupStatusCache.GetData().PropertyExists<THeader>(x => x.Reference)
            };

            var data = ldownload.GetOutstandingItems(dataArgs);
            // With no data, nothing is shown and index is left unchanged.
            if (data == null)
            {
                return;
            }

            var viewModelEntries = new List<LedgerAllocationDetailViewModel>();
            // Cash allocation is on unless the validated range layout is AllocationOnly.
            var vm = new CashAllocationViewModel<LedgerAllocationDetailViewModel>
            {
                CashAllocation = LedgerAllocationFunctions.ValidateRanges<TBank, THeader, TDetail>(RangeGroupStatusCache).mode != Services.LedgerAllocation.CashAllocationMode.AllocationOnly
            };
            
            EventPublisher.Publish(new ShowProgressEvent());
            if (vm.CashAllocation)
            {
                // Cash allocation needs a positive cash amount; if the user cancels that prompt,
                // the allocation stops here and nothing is written.
                if (!PopulateRequiredValueForCashAllocation(vm, index))
                {
                    return;
                }
                // Credit lines are offered only in cash allocation mode; debit lines are always
                // offered.
                foreach (var creditEntry in data.CreditEntries)
                {
                    viewModelEntries.Add(new LedgerAllocationDetailViewModel(creditEntry) { IsCreditLine = true });
                }
            }
            foreach (var debitEntry in data.DebitEntries)
            {
                viewModelEntries.Add(new LedgerAllocationDetailViewModel(debitEntry) { IsCreditLine = false });
            }

            // Amounts already entered on the sheet for this trader are copied onto the matching
            // lines before the dialog opens.
            MapSheetDataWithSage(trader, viewModelEntries);
            vm.Trader = data.AccountReference;
            vm.TraderName = data.AcccountName;
            vm.Allocations = new System.Collections.ObjectModel.ObservableCollection<LedgerAllocationDetailViewModel>(viewModelEntries);
            vm.Outstanding = 0;
            //this can't be false at point of load jan 2021.
            vm.IsMandatoryFieldsValid = true;

            EventPublisher.Publish(new ShowProgressEvent());
            var form = new Prilelia.Excelerator.Sage200.LedgerAllocation.Views.CashAllocationForm<LedgerAllocationDetailViewModel>();
            vm.Caption = "Allocation Entry for account reference: " + vm.Trader + "(" + vm.TraderName + ")";
            vm.HelpPage = allocateHelpPage;

            // Dont change this line. The difference must be calculated before the dialog is shown.
            vm.CalculateDifference();
            ExceleratorUI.SetCurrentOwnerHwnd(form, _productState);
            form.ShowDialog(vm);
            // Only an OK result writes anything back; any other result leaves the sheet and index
            // as they were.
            if (vm.Result == Prilelia.Wpf.Enums.MessageBoxWindowResult.OK)
            {
                // The edited allocations are handed to AfterFetchEvent subscribers through the
                // same argument object used for BeforeFetchEvent.
                eventArgs.Result = new[] { vm.Allocations };
                EventPublisher.Publish(new AfterFetchEvent(eventArgs));
                // The written trader row carries only account, name and the two amounts; other
                // header fields are not set here.
                var traderDto = new THeader
                {
                    Account = trader,
                    Name = data.AcccountName,
                };


                traderDto.AllocateThisTime = Convert.ToDouble(vm.AllocatedAmount);
                traderDto.CashAmount = Convert.ToDouble(vm.CashAmount);
               
                foreach (var item in vm.Allocations)
                {
                    // Lines whose amount rounds to zero at two decimals, such as 0.004, are
                    // dropped unless PopulateUnallocatedItems is set; negative credit amounts
                    // count through Math.Abs.
                    if (Math.Round(Convert.ToDouble(Math.Abs(item.AllocateAmount)), 2) > 0 || vm.PopulateUnallocatedItems)
                    {
                        var allocationDetail = item.BaseDto;
                        // Writes the rounded amount back onto the line's BaseDto, so 12.345 is
                        // stored as 12.35 with midpoint-to-even rounding.
                        allocationDetail.AllocateAmount = Math.Round((decimal)item.AllocateAmount, 2);
                        traderDto.AllocationDetails.Add(allocationDetail);
                    }
                }
                var i = index;
                SpreadsheetIOAPI.PutDTOToSheet(traderDto, ref index);
                // When the write moved index, it is stepped back one so index sits on the last row
                // written; the list Allocate's index++ then lands on the next free row. For
                // example, writing from row 5 that moves index to 8 leaves index at 7.
                if (i != index)
                {
                    index -= 1;
                }
            }
        }

        private void MapSheetDataWithSage(string trader, List<LedgerAllocationDetailViewModel> entries)
        {
            // Only sheet lines with a non-zero amount and a non-blank reference are mapped. A
            // positive amount goes to debit lines with the same invoice number and a negative
            // amount to credit lines. When several sheet lines share a reference, the last one
            // wins, and every matching dialog line receives the amount.
            var sheetData = SpreadsheetIOAPI.LoadSheet<TBase>();
            if (sheetData != null && sheetData.Children.Count > 0)
            {
                foreach (TBank bank in sheetData.Children)
                {
                    foreach (THeader trade in bank.Children)
                    {
                        if (trade.Account == trader)
                        {
                            if (trade.AllocationDetails.Count > 0)
                            {
                                foreach (TDetail allocation in trade.AllocationDetails)
                                {
                                    if (allocation.AllocateAmount != null && allocation.AllocateAmount != 0 &&
                                        !string.IsNullOrWhiteSpace(allocation.Reference))
                                    {
                                        foreach (var cae in entries)
                                        {
                                            // cheching for debit
                                            if (allocation.AllocateAmount > 0 && cae.InvoiceNumber == allocation.Reference &&
                                                !cae.IsCreditLine)
                                            {
                                                // map allocation amount between the files
                                                cae.AllocateAmount = (float)allocation.AllocateAmount.Value;
                                            }
                                            else
                                            {
                                                // then for credit
                                                if (allocation.AllocateAmount < 0 && cae.InvoiceNumber == allocation.Reference &&
                                                    cae.IsCreditLine)
                                                {
                                                    // map allocation amount between the files

                                                    cae.AllocateAmount = (float)allocation.AllocateAmount.Value;
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        private bool PopulateRequiredValueForCashAllocation(CashAllocationViewModel<LedgerAllocationDetailViewModel> vm, int  index)
        {
            // Capture cash amount and allocate cash amount
            // Get the existing value if saved in excel sheet or ask for value
            var cashAmount = SpreadsheetIOAPI.GetValue<THeader>(index, x => x.CashAmount)?.ToString();
            // A cash amount already on the trader row is reused only if it parses and rounds above
            // zero at two decimals; otherwise the user is asked for one.
            if (!(decimal.TryParse(cashAmount, out decimal cAmount) && Math.Round(Convert.ToDouble(cAmount), 2) > 0))
            {
                var cashAmountInputForm = new CashAmountInputForm();
                var cashAmountVM = new CashAmountInputViewModel();
                ExceleratorUI.SetCurrentOwnerHwnd(cashAmountInputForm, _productState);
                cashAmountInputForm.ShowDialog(cashAmountVM);
                // The prompt counts only when confirmed with a strictly positive amount; returning
                // false makes the caller abandon this trader's allocation.
                if (cashAmountVM.Result == Prilelia.Wpf.Enums.MessageBoxWindowResult.OK &&
                    cashAmountVM.CashAmount > 0.0M)
                {
                    cAmount = cashAmountVM.CashAmount;
                }
                else
                {
                    return false;
                }
            }

            // Will be always positive
            vm.CashAmount = (float)cAmount;

            var allocationTotal = SpreadsheetIOAPI.GetValue<THeader>(index, x => x.AllocateThisTime)?.ToString();
            // Default value will be always 0
            if (decimal.TryParse(allocationTotal, out decimal aThisTime) && aThisTime > 0)
            {
                vm.AllocateCashAmountThisTime = (float)aThisTime;
            }
            else
            {
                vm.AllocateCashAmountThisTime = vm.CashAmount;
            }

            var bankCode = SpreadsheetIOAPI.GetValue<TBank>(1, x => x.BankCode)?.ToString();
            return true;
        }

		private bool HasNoReference()
		{
			var rgs = RangeGroupStatusCache.GetData();
			// True when THeader.Reference has no mapped column in the current ranges; Download
			// uses this to choose between fetching both credits and debits or only debits.
			return !rgs.PropertyExists<THeader>(x => x.Reference);
		}
		protected abstract LedgerAllocationCreditDebitDTO GetOutstandingItems(AccountItemsGetDataArgs dataArgs);
		
		
	}
}
