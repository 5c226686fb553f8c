/*
 * Supplies the stock-transfer steps of the ItemPrint flow. It offers the stock transaction history
 * layout and gathers stock codes from the active cells or the whole loaded sheet. The user
 * confirms them in a selection browse, and the codes are then sent to the stock-transfer API. The
 * criteria object is shared state: reading the whole sheet sets codes, warehouses and bins, while
 * PrintItems replaces only the codes. The warehouses and bins from the last full-sheet read
 * therefore go into every later print.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.StockTransfer;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.StockTransfers;

public class StockTransfersItemPrint : ItemPrint
{
    private readonly IStockTransfersAPI _stockTransfersApi;
    private readonly ExceleratorServicesBase _exceleratorServicesBase;
    private readonly ISpreadsheetIOAPI _spreadsheetIOAPI;

    /// <summary>
    /// Created once per instance and reused across prints, so values stay in it between calls.
    /// </summary>
    private readonly StockTransferPrintingCriteria _printingCriteria = new();
    private readonly PrintItemSelection _printItemSelection;

    public StockTransfersItemPrint(IStockTransfersAPI stockTransfersApi, IItemPrintParams printParams) : base(printParams.EventPublisher)
    {
        _stockTransfersApi = stockTransfersApi ?? throw new ArgumentNullException(nameof(stockTransfersApi));
        _printItemSelection = printParams.PrintItemSelection ?? throw new ArgumentNullException(nameof(PrintItemSelection));
        _spreadsheetIOAPI = printParams.SpreadsheetIoApi ?? throw new ArgumentNullException(nameof(printParams.SpreadsheetIoApi));
        _exceleratorServicesBase = printParams.ExceleratorServicesBase ?? throw new ArgumentNullException(nameof(ExceleratorServicesBase));
    }
    protected override (bool displayBrowse, string selectedLayout) LayoutBrowse() => (true, "stock\\Stock Transaction History.report");
    
    /// <summary>
    /// Returns the StockCode values of the active cells as strings. If the range read gives null,
    /// the whole result is null.
    /// </summary>
    protected override List<string> GetItemsSelectedOnSheet() =>
        _spreadsheetIOAPI.GetRangeValuesForActiveCells<StockTransferDTO>(f => f.StockCode, 1)?.Select(x => x.stringValue).ToList();

    /// <summary>
    /// Fills the printing criteria as a side effect and returns the sheet's stock codes for
    /// selection.
    /// </summary>
    protected override List<string> GetAllValuesOnSheet()
    {
        // When the loaded sheet is not a StockTransferBaseDTO, the criteria stay as they were. The
        // method then returns the previous codes, or an empty list if none were set. Null rows are
        // skipped.
        if (_exceleratorServicesBase.LoadSheet() is StockTransferBaseDTO stockTransferBaseDTO)
        {
            // Codes keep duplicates, but warehouses and bins are made distinct. For example, rows
            // (A, WH1, B1) and (A, WH1, B2) give Codes [A, A], Warehouses [WH1] and Bins [B1, B2].
            _printingCriteria.Codes = stockTransferBaseDTO.StockTransferList.Where(x => x != null).Select(x => x.StockCode).ToList();
            _printingCriteria.Warehouses = stockTransferBaseDTO.StockTransferList.Where(x => x != null).Select(x => x.StockLocation.Warehouse).Distinct().ToList();
            _printingCriteria.Bins = stockTransferBaseDTO.StockTransferList.Where(x => x != null).Select(x => x.StockLocation.BinDTO.Bin).Distinct().ToList();
        }
        return _printingCriteria.Codes ?? new List<string>();
    }

    protected override (bool browseItems, List<string> selectedItems) BrowseSelection(List<string> sheetValues, bool isSelectedOnSheet)
    {
        // When the items came from the selected cells, the browse opens with all records marked
        // and asks the user to confirm them.
        _printItemSelection.AllRecordsSelected = isSelectedOnSheet;
        _printItemSelection.Caption = isSelectedOnSheet ? "Confirm item selected on Sheet" : "Select item to print";
        _printItemSelection.SelectedItems = sheetValues;
        _printItemSelection.DisplayBrowse();

        // Any result other than OK, such as a cancel, returns no items and a false flag.
        if (_printItemSelection.Result != Prilelia.Wpf.Enums.MessageBoxWindowResult.OK)
            return (false, null);

        return (true, _printItemSelection.SelectedItems);
    }

    /// <summary>
    /// Prints the chosen stock codes, within the warehouses and bins gathered from the sheet.
    /// </summary>
    protected override bool PrintItems(List<string> selectedItems, string useLayoutName)
    {
        // Only the codes are replaced. Warehouses and bins keep whatever GetAllValuesOnSheet last
        // stored, or their initial values if it never found a stock-transfer sheet.
        _printingCriteria.Codes = selectedItems;
        return _stockTransfersApi.PrintItems(_printingCriteria, useLayoutName);
    }

    /// <summary>
    /// Matches the layout that LayoutBrowse preselects.
    /// </summary>
    protected override string DefaultLayout => "stock\\Stock Transaction History.report";
}
