/*
 * Abstract base for spreadsheet order handling over a header, detail and container DTO type, built
 * on the Sage 200 transactions excelerator base. It deletes order lines in two ways: through a
 * deletion browse, or from sheet rows picked through the right-click menu. In both cases it
 * validates ranges, reads the document number from the sheet, fetches the order through the order
 * API, checks its status and confirms with the user. It then marks the matching lines deleted,
 * saves, and can re-download the order. It also downloads orders onto the sheet, writes generated
 * numbers and totals back after a save, and runs subclass value calculation inside a
 * bulk-processing block. The right-click builder fills _selLineNumbers, and the "DeleteItem" path
 * reads it, so that list reflects the most recent right-click.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Autofac;

using Prilelia.API.Types;
using Prilelia.API.Types.MetaData;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator.Menu;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Ranges;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Finance.Types.Browse;

using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.Sage200.Finance
{
    /// <summary>
    /// The End user use the excelerator.
    /// The developer writes the consumer code.
    /// The consumer code implements a Contract and a Base clase.
    /// </summary>
    public abstract class OrderExcelerator<THeader, TDetail, TBase> : S200TransactionsExceleratorBase
        where THeader : OrderDTO
        where TDetail : OrderStandardItemDTO
        where TBase : ExtendedMainBusinessDTO
    {
        /// <summary>
        /// Prefix for the results title built in CreateResultsListViewModelHelper.
        /// </summary>
        private readonly string _orderType;
        /// <summary>
        /// The base BusinessAPI seen through IOrderAPI via an "as" cast; all order fetches and line
        /// deletions here go through it.
        /// </summary>
        private readonly IOrderAPI _orderAPI;
        /// <summary>
        /// Builds, for one fetched order, the browse that lists its lines so the user can choose
        /// which to delete.
        /// </summary>
        private readonly OrderDetailsBrowse.Factory _deleteOrderDetailsBrowseFactory;
        private readonly IAdditionalChargesBrowse _additionalCharges;

        /// <summary>
        /// Pairs of (line number read from the sheet, sheet row). Rebuilt on every right-click and
        /// still null before the first one, which InternalDeleteOrderItem handles.
        /// </summary>
        private List<(int databaseRow, int spreadsheetRow)> _selLineNumbers;

        /// <summary>
        /// Taken from the aggregate without the null check applied to the two browses above.
        /// </summary>
        protected readonly IOrder OrderEntityBrowse;

        public OrderExcelerator(
            IOrderExceleratorServiceAggregate serviceAggregate,
            string orderType)
            : base(serviceAggregate)
        {
            _orderType = orderType;
            _orderAPI = BusinessAPI as IOrderAPI;
            // Construction fails with ArgumentNullException when either the additional-charges
            // browse or the delete-browse factory is missing.
            _additionalCharges = serviceAggregate.AdditionalChargesBrowse ??
                                 throw new ArgumentNullException("AdditionalChargesBrowse");
            _deleteOrderDetailsBrowseFactory = serviceAggregate.DeleteOrderDetailsBrowseFactory ??
                                               throw new ArgumentNullException("DeleteOrderDetailsBrowseFactory");
            OrderEntityBrowse = serviceAggregate.OrderEntityBrowse;
        }

        protected override void ProgressMessageBeforeValidation(IMainBusinessObject loadedData)
        {
            // The loaded data must be a TBase; its Children count is reported as the number of
            // orders found.
            var companyDto = (TBase) loadedData;
            ShowProgress($"Validating {((BusinessDTO) companyDto).Children.Count} Order found");
        }

        /// <summary>
        /// Launch Additional charges browse if applicable
        /// </summary>
        /// <param name="enteredValue"></param>
        public void AdditionalCharges(string enteredValue)
        {
            // The browse opens only when the current range allows browsing and the active cell
            // maps to the detail Code property. OffsetInBrowseRange tells the browse which row to
            // fill.
            if (this.BrowseAvailableForThisRange())
            {
                var desc = CurrentExcelMeta.PropertyName.FullName();

                if (desc == ExUtils.GetFullPropertyName<TDetail>(x => x.Code))
                {
                    _additionalCharges.EnteredValue = enteredValue;
                    _additionalCharges.Index = OffsetInBrowseRange;
                    _additionalCharges.DisplayBrowse();
                }
            }
        }

        /// <summary>
        /// Delete Order Items
        /// Code correctness is check as part of browse processing. Not possible to do here as possible to have multiple ranges for entity and multiple entity records selected
        /// </summary>
        public void DeleteOrderItems()
        {
            // ValidateRanges has already posted its own messages, so a non-empty result just ends
            // the command.
            if (ValidateRanges().Any())
            {
                return; // some error message has been posted
            }

            InternalDeleteOrderItems();
        }

        protected virtual void InternalDeleteOrderItems()
        {
            var orderID = InternalGetDocumentID();

            if (orderID == null)
            {
                return;
            }

            // headerOnly is false because the deletion browse and the later line matching both
            // need the order's lines.
            var orderDTO = _orderAPI.GetMainEntityByDocumentNumbers(CreateOrderDownloadDataArgs(new List<object> {orderID}, false)).FirstOrDefault();

            if (!CanDeleteOrderItems(orderDTO))
            {
                return;
            }

            var browse = _deleteOrderDetailsBrowseFactory(orderDTO);
            browse.HelpPage = DeleteHelpPage;

            // A null result means the user cancelled; otherwise the chosen rows are treated as
            // TDetail and passed to the shared delete handler.
            var result = browse.BrowseData();

            // browse cancelled
            if (result == null)
            {
                return;
            }

            OnDeleteHandler(result.DataRows.Cast<TDetail>().ToList(), orderDTO);
        }

        protected virtual bool CanDeleteOrderItems(OrderDTO orderDTO)
        {
            //validation checks for deleting order items
            if (orderDTO == null)
            {
                // With a null order, ItemIdentifierDesc yields null, so the alert reads "Document:
                // not found".
                HandleAlert($"Document:{ItemIdentifierDesc(orderDTO)} not found", DeleteHelpPage);
                return false;
            }

            // Only orders at "Live", "On hold" or "Draft" may lose lines. The comparisons are
            // exact and case-sensitive, so any other status text is refused.
            if (orderDTO.Status != "Live" && orderDTO.Status != "On hold" && orderDTO.Status != "Draft")
            {
                HandleAlert($"Document:{ItemIdentifierDesc(orderDTO)} cannot have lines deleted as it is at status {orderDTO.Status}", DeleteHelpPage);
                return false;
            }

            return true;
        }

        protected virtual object InternalGetDocumentID()
        {
            return InternalGetDocumentNo().docNo;
        }
        
        /// <summary>
        /// Returns DocumentNo value of first row of range which contains DocumentNo field
        /// </summary>
        /// <returns></returns>
        protected (string docNo, int docNoRow) InternalGetDocumentNo()
        {
            // Finds the document number for the current position. It starts at the first row of
            // any range with status, or row 1, and walks upward to the nearest non-blank header
            // DocumentNo. Example: start row 5, rows 5 and 4 blank, row 3 holds the number, so the
            // method returns (that number, 3). A single-row DocumentNo range is read at row 1
            // directly.
            int row = 1;
            int docNoRow = -1;
            // Try and find the range of DocumentNo by checking if range with Status=1 exists.
            var status = this.SpreadsheetIOAPI.InAnyRangeWithStatus();
            // Only the first entry of the status result is used as the starting row; with no
            // status range the search starts at row 1.
            if (status.Item1 != null && status.Item3.Count > 0)
            {
                row = status.Item3[0].Item1;
            }

            var orderNo = string.Empty;
            var rgGrpStatus = this.RangeGroupStatusCache.GetData();
            if (rgGrpStatus.PropertyExists<THeader>(x => x.DocumentNo))
            {
                if (this.SpreadsheetIOAPI.GetRowCount<THeader>(x => x.DocumentNo) > 1)
                {
                    for (int i = row; i >= 1; i--)
                    {
                        orderNo = this.SpreadsheetIOAPI.GetValue<string, THeader>(i, x => x.DocumentNo);
                        if (!string.IsNullOrWhiteSpace(orderNo))
                        {
                            docNoRow = i;
                            break;
                        }
                    }
                }
                else
                {
                    orderNo = this.SpreadsheetIOAPI.GetValue<string, THeader>(1, x => x.DocumentNo);
                    docNoRow = 1;
                }
            }

            // Does Document No Range exist?
            if (string.IsNullOrWhiteSpace(orderNo))
            {
                this.HandleAlert($"{this.TransactionTypeDesc} number required.", this.DeleteHelpPage);
                return (null, docNoRow);
            }

            return (orderNo, docNoRow);
        }

        private bool ConfirmLineDeletion(string documentNo, List<TDetail> selectedItems)
        {
            // An empty or null selection returns false without showing any prompt, so nothing is
            // deleted.
            if (selectedItems == null || selectedItems.Count == 0)
            {
                return false;
            }

            var resultsEvent = new ResultsWithConfirmationEvent(new List<string> {"Line No", "Description", "Quantity"}, this.DeleteHelpPage)
                {
                    Header = 
                        $"You are about to delete following {selectedItems.Count} item(s) from {TransactionTypeDesc.ToLower()} {documentNo}." +
                              Environment.NewLine
                            + "Click on details to see the lines being deleted",
                };

            foreach (var item in selectedItems)
            {
                resultsEvent.ResultsList.Add(new List<string>
                {
                    item.LineNumber.ToString(),
                    item.CodeOrDescription,
                    item.LineQuantity.ToString(),
                });
            }

            // Result is read straight after Publish, so it holds whatever the event's handlers set
            // while the prompt was shown; that value decides whether deletion goes ahead.
            EventPublisher.Publish(resultsEvent);

            return resultsEvent.Result;
        }

        bool OnDeleteHandler(List<TDetail> selectedItems, OrderDTO orderDTO)
        {
            if(!ConfirmLineDeletion(ItemIdentifierDesc(orderDTO), selectedItems))
            {
                return false;
            }

            // Pairs each selected line with the fetched order's line that has the same LineNumber.
            // Selected lines with no match in the order are dropped.
            var matchedLines = from line in selectedItems
                               from item in orderDTO.Children.Cast<TDetail>()
                               where
                                   line.LineNumber == item.LineNumber
                               select new
                               {
                                   line,
                                   item
                               };


            // The flag is set on the order's own children, not the selected copies, because the
            // order object is what gets saved.
            foreach (var item in matchedLines.Select(c => c.item))
            {
                item.IsDeleted = true;
            }

            bool saveResult;

            // A failed save reports its exception through HandleAppException and counts as
            // unsuccessful rather than propagating.
            try
            {
                saveResult = DeleteMarkedLines(orderDTO);
            }
            catch (Exception e)
            {
                saveResult = false;
                HandleAppException(e);
            }

            // only proceed if the save was successful
            if (saveResult &&
                DisplayYesNoConfirmation($"Do you want to download the {TransactionTypeDesc.ToLower()} again on the sheet?"))
            {
                this.SpreadsheetIOAPI.ClearAllRanges(true);
                InternalDownloadOrder(new List<object> { ItemIdentifier(orderDTO) }, false, 1);
                return saveResult;
            }

            return false;
        }



        /// <summary>
        /// Entry point for the "DeleteItem" right-click item; it works on the line numbers
        /// collected when that menu was built.
        /// </summary>
        public void DeleteItem(string str)
        {
            if (ValidateRanges().Any())
            {
                return; // some error message has been posted
            }
            
            var orderDTO = GetOrderToDelete();
            if (orderDTO != null)
            {
                InternalDeleteOrderItem(orderDTO);
            }
        }

        /// <summary>
        /// Deletes the order lines picked on the sheet (the line numbers the right-click menu
        /// found) after the same confirmation as the deletion browse.
        /// </summary>
        private void InternalDeleteOrderItem(OrderDTO orderDTO)
        {
            if (!CanDeleteOrderItems(orderDTO))
            {
                return;
            }

            // Sheet rows are ignored here; only line numbers are matched. If no right-click has
            // populated the list, the selection is empty and ConfirmLineDeletion stops the
            // deletion.
            var lineNumbers = (_selLineNumbers ?? new List<(int databaseRow, int spreadsheetRow)>()).Select(x => x.databaseRow).ToList();
            var selectedItems = orderDTO.Children.Cast<TDetail>()
                .Where(x => x.LineNumber.HasValue && lineNumbers.Contains(x.LineNumber.Value)).ToList();
            OnDeleteHandler(selectedItems, orderDTO);
        }

        /// <summary>
        /// Fetches the full order (lines included) for the document number on the sheet, or returns
        /// null when no number is found or the API returns nothing.
        /// </summary>
        private OrderDTO GetOrderToDelete()
        {
            var orderId = InternalGetDocumentID();

            if (orderId == null)
            {
                return null;
            }

            return _orderAPI
                .GetMainEntityByDocumentNumbers(CreateOrderDownloadDataArgs(new List<object> {orderId}, false))
                .FirstOrDefault();
        }

        protected void InternalDownload(IOrder order)
        {
            if (ValidateRanges().Any())
            {
                return; // some error message has been posted
            }

            // The company is loaded before the browse opens. IsDownload is set so the order browse
            // runs in download mode.
            LoadCompany();

            order.IsDownload = true;
            order.DisplayBrowse();

            HideProgress();
        }

        /// <summary>
        /// Virtual so subclasses can build different fetch arguments; the string overload boxes
        /// each number and calls through to it.
        /// </summary>
        protected virtual OrderDataServiceArgs CreateOrderDownloadDataArgs(List<object> orderNos, bool headerOnly)
        {
            return new OrderDataServiceArgs(orderNos, headerOnly);
        }
        protected OrderDataServiceArgs CreateOrderDownloadDataArgs(List<string> orderNos, bool headerOnly)
        {
            return CreateOrderDownloadDataArgs(orderNos.Cast<object>().ToList(), headerOnly);
        }

        private void InternalDownloadOrder(List<object> orderIDs, bool showClearRangeMessage, int startRow)
        {
            if (showClearRangeMessage)
            {
                if (!ClearRangesMessage())
                {
                    return;
                }
            }

            var rgGrpStatus = this.RangeGroupStatusCache.GetData();
            // Lines are fetched only when the sheet has a detail Code range; otherwise just
            // headers are downloaded.
            var headerOnly = !rgGrpStatus.PropertyExists<TDetail>(x => x.Code);

            // retrieving the batch from the DB
            var headerList = _orderAPI.GetMainEntityByDocumentNumbers(CreateOrderDownloadDataArgs(orderIDs, headerOnly)).Cast<THeader>().ToList();

            // An empty result leaves the sheet untouched.
            if (headerList == null || headerList.Count == 0)
            {
                return;
            }

            var nextRow = startRow;

            foreach (var header in headerList)
            {
                if (header != null)
                {
                    // PutDTOToSheet advances nextRow by reference. In header-only mode one extra
                    // row is added per order, so each order gets its own row.
                    SpreadsheetIOAPI.PutDTOToSheet(header, ref nextRow);
                }

                if (headerOnly)
                {
                    nextRow++;
                }
            }
        }

        protected bool DeleteMarkedLines(OrderDTO dto)
        {
            // The delete call runs through the base sub-batch save. Success is judged afterwards
            // from the order's own error and cancelled-warning state, not from a return value.
            AttemptSaveSubBatch(dto, (api, dto2) => InvokeDelete(api, dto2));
            
            return !dto.HasErrorsOrCancelledWarnings;
        }

        private MainBusinessDTO InvokeDelete(IBusinessAPI api, MainBusinessDTO dto)
        {
            // Uses _orderAPI for the delete rather than the api argument passed in by
            // AttemptSaveSubBatch.
            return _orderAPI.DeleteOrderItems((OrderDTO) dto);
        }

        protected bool ClearRangesMessage()
        {
            // Ranges are cleared only when the user confirms; returning false tells
            // InternalDownloadOrder to abandon the download.
            if (ClearRangesConfirmation())
            {
                this.SpreadsheetIOAPI.ClearAllRanges(false);
                return true;
            }

            return false;
        }


        /// <summary>
        /// Virtual so a subclass can identify orders by another value. The result is what the
        /// re-download after deletion fetches by.
        /// </summary>
        protected virtual object ItemIdentifier(OrderDTO orderDTO)
        {
            return orderDTO.DocumentNo;
        }

        protected virtual string ItemIdentifierDesc(OrderDTO orderDTO)
        {
            // Null-safe, which is what lets the not-found alert in CanDeleteOrderItems run with a
            // null order.
            return orderDTO?.DocumentNo;
        }


        #region UpdateSheetAfterSave



        /// <summary>
        /// After a successful saved, write the results back to the spreadsheet.
        /// </summary>
        /// <param name="batchDTO"></param>
        protected override void UpdateSheetAfterSave(IMainBusinessObject batchDTO)
        {
            HideProgress();

            // Each header's SourceId, converted to an integer, is used as the sheet row to write
            // to. The same holds for each line's SourceId when writing LineNet and LineTaxValue.
            var content = (List<THeader>) (BusinessListBase<THeader>) ((IEditableBusinessObject) batchDTO).Children;

            foreach (var hd in content)
            {
                // Generated transaction number(s) returned to blank DocumentNo cell
                SpreadsheetIOAPI.PutValue(Conversions.ToInteger(hd.SourceId),
                    ExUtils.GetFullPropertyName<THeader>(x => x.DocumentNo),
                    hd.DocumentNo);

                foreach (var ln in (List<TDetail>) (BusinessListBase<TDetail>) hd.Children)
                {
                    // Write generated line total
                    SpreadsheetIOAPI.PutValue(Conversions.ToInteger(ln.SourceId),
                        ExUtils.GetFullPropertyName<TDetail>(x => x.LineNet),
                        (object) ln.LineNet);

                    // Write generated line tax
                    SpreadsheetIOAPI.PutValue(Conversions.ToInteger(ln.SourceId),
                        ExUtils.GetFullPropertyName<TDetail>(x => x.LineTaxValue),
                        (object) ln.LineTaxValue);
                }
            }
        }

        /// <summary>
        /// Enables child exceleration classes to add context menu's which appear when right clicking on the spreadsheet
        /// </summary>
        /// <param name="menuItems"></param>
        /// <param name="exMetaData"></param>
        /// <param name="rngStatus"></param>
        protected override void AddCustomRightClickOptions(
            ref List<RightClickContextMenuItem> menuItems,
            List<(int, int)> offsets,
            ExcelMetaDataField exMetaData,
            RangeStatus rngStatus)
        {
            // Range sizes are checked against the metadata before the selection is read.
            var rgGrpStatus = this.RangeGroupStatusCache.GetData();
            rgGrpStatus.CheckRangeSizes(this.ExcelMetaDataCache.GetData());

            // Cleared on every right-click so a stale selection never carries into DeleteItem.
            _selLineNumbers = new List<(int databaseRow, int spreadsheetRow)>();
            // When the second group size equals 1, every selected row in every offset is read.
            // Otherwise only the first row is. Example: offsets [(10, 3)] reads rows 10, 11 and 12
            // in the first case and only row 10 in the second, because the break repeats for every
            // later row.
            bool allRanges = RangeGroupStatusCache.GetData().GroupSizes[1] == 1;

            // Menu items are added only for a non-empty selection at transaction level 2. This
            // early return also leaves out the Additional Charges item.
            if (offsets.Count <= 0 || exMetaData.TransactionLevel != 2)
            {
                return;
            }

            if (rgGrpStatus.PropertyExists<TDetail>(x => x.LineNumber))
            {
                var allValid = true;
                var rgCount = 0;

                foreach (var (offset, count) in offsets)
                {
                    for (var i = 0; i < count; i++)
                    {
                        if (rgCount > 0 && !allRanges)
                        {
                            break;
                        }

                        var lnNo =
                            this.SpreadsheetIOAPI
                                .GetValue<int?, TDetail>(offset + i, x => x.LineNumber);

                        // A blank or non-positive line number hides the delete item but does not
                        // stop valid rows from being recorded. The label turns plural once more
                        // than one row was read.
                        if (lnNo == null || lnNo <= 0)
                        {
                            allValid = false;
                        }
                        else
                        {
                            _selLineNumbers.Add((lnNo.Value, offset + i));
                        }

                        rgCount++;
                    }
                }

                var s = (rgCount > 1) ? "s" : "";

                if (allValid) // if all rows have a valid line number
                {
                    menuItems.Add(new RightClickContextMenuItem($"&Delete item{s}",
                                                                "DeleteItem",
                                                                "DeleteItem"));
                }
            }

            //Adding additional charges to context menu
            menuItems.Add(new RightClickContextMenuItem(
                $"&Additional Charges",
                "AdditionalCharges",
                "AdditionalCharges"));
        }

        

        protected override string SavedMessage(IMainBusinessObject dto)
        {
            // An empty string, so no extra saved text is shown.
            return "";
        }
        

        protected override ResultsEvent CreateResultsListViewModelHelper(IMainBusinessObject result, bool isSaved)
        {
            return CreateResultsListViewModelHelper<OrderDTO>(
                result,
                dto =>
                {
                    // Totals are recalculated before the row is built. Unsaved orders without a
                    // number show "<Generate>", and the title combines _orderType with the
                    // lowercased transaction description.
                    dto.CalculateTotals();

                    return new string[]
                    {
                        dto.DocumentNo == null ? "<Generate>" : dto.DocumentNo.ToString(),
                        dto.Account,
                        dto.AccountDocumentNo,
                        dto.ItemsAdded.ToString(),
                        dto.ItemsUpdated.ToString()
                    };
                },
                new List<string>()
                {
                    "Document No",
                    "Account",
                    "Reference No",
                    "Lines added",
                    "Lines updated",
                }, _orderType + " " + TransactionTypeDesc.ToLower(),
                isSaved);
        }

        #endregion

        public void CalculateValues()
        {
            if (ValidateRanges().Any())
            {
                return; // some error message has been posted
            }

            // Confirmation is skipped in non-interactive mode. Declining ends the command before
            // fast entry is suspended.
            if (!NonInteractiveMode &&
                !DisplayYesNoConfirmation("Confirm Values Calculation. Do you want to continue?", CalculateValuesHelpPage))
            {
                return;
            }

            try
            {
                // Fast entry is suspended and bulk processing is announced before the subclass
                // calculation. The finally block restores both, even when InternalCalculateValues
                // throws.
                SpreadsheetAPI.SuspendFastEntry();
                EventPublisher?.Publish(new BulkSpreadsheetProcessingEvent(true));

                InternalCalculateValues();
            }
            catch (Exception e)
            {
                HandleAppException(e);
            }
            finally
            {
                SpreadsheetAPI.ResumeFastEntry();
                EventPublisher?.Publish(new BulkSpreadsheetProcessingEvent(false));
            }
        }

        protected abstract void InternalCalculateValues();

        protected override string GetReference(IMainBusinessObject dto)
        {
            // Joins the document numbers of all child orders with commas; string.Join turns a null
            // number into an empty entry.
            return string.Join(",",
                ((TBase) dto).Children.Cast<OrderDTO>
                ().Select(item => item.DocumentNo).ToList());
        }

        /// <summary>
        /// Help page shown with every deletion alert and confirmation in this class.
        /// </summary>
        protected abstract string DeleteHelpPage { get; }

        protected abstract string TransactionTypeDesc { get; }
    }
}
