using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using Autofac.Events;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.Printing;

namespace Prilelia.Excelerator.Sage200.Finance.Printing
{
    /// <summary>
    /// For printing, as an alternative to ListDocumentLayoutItemPrint, when we know all the items we need to
    /// select were downloaded and don't require additional codes to download.  For example, for printing
    /// invoices and orders, you have to download and additional code first, because the download settings may
    /// contain entries for EL, SI or SC then you need transaction numbers downloaded before the ORD or INV,
    /// in order to download all the document lines etc.
    /// </summary>
    /// <typeparam name="TDTO">DTO to select a layout for</typeparam>
    public abstract class DocumentLayoutItemPrint<TDTO> : ItemPrint
    {
        private readonly IDocumentLayoutBrowse _documentLayoutBrowse;
        protected readonly ISpreadsheetIOAPI SpreadsheetIoApi;
        protected readonly ExceleratorServicesBase ExceleratorServicesBase;
        private readonly PrintItemSelection _printItemSelection;


        /// <summary>
        /// Selects the sheet column whose values are the keys of the items to print.
        /// </summary>
        protected abstract Expression<Func<TDTO, object>> PrimaryRange { get; }

        protected abstract string BrowseSelectionCaption { get; }

        public DocumentLayoutItemPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams):base(layoutItemPrintParams.EventPublisher)
        {
            _documentLayoutBrowse = layoutItemPrintParams.DocumentLayoutBrowse ?? throw new ArgumentNullException(nameof(layoutItemPrintParams.DocumentLayoutBrowse));
            SpreadsheetIoApi = layoutItemPrintParams.SpreadsheetIoApi ?? throw new ArgumentNullException(nameof(layoutItemPrintParams.SpreadsheetIoApi));
            ExceleratorServicesBase = layoutItemPrintParams.ExceleratorServicesBase ?? throw new ArgumentNullException(nameof(layoutItemPrintParams.ExceleratorServicesBase));
            _printItemSelection = layoutItemPrintParams.PrintItemSelection ?? throw new ArgumentNullException(nameof(layoutItemPrintParams.PrintItemSelection));

        }

        /// <summary>
        /// Display the layout browse selection
        /// </summary>
        /// <returns>Display the browse (true), and selected layout</returns>
        protected override (bool displayBrowse, string selectedLayout) LayoutBrowse()
        {
            // The browse counts as shown when no layout data was found, so printing still goes on
            // and falls back to DefaultLayout.
            return (_documentLayoutBrowse.DisplayBrowse() || _documentLayoutBrowse.NoDataFound, _documentLayoutBrowse.SelectedLayout);
        }
        protected override List<string> GetItemsSelectedOnSheet()
        {
            // Reads column offset 1 of PrimaryRange for each active cell row; a null result makes
            // the caller use every value on the sheet.
            List<(int activeCellRow, string itemKey)> values = SpreadsheetIoApi.GetRangeValuesForActiveCells(PrimaryRange, 1);
            return values?.Select(x => x.itemKey).ToList();
        }

        protected override (bool browseItems, List<string> selectedItems) BrowseSelection(List<string> sheetValues, bool isSelectedOnSheet)
        {
            // Items already picked on the sheet are preselected and the caption asks for
            // confirmation, not a fresh choice.
            _printItemSelection.AllRecordsSelected = isSelectedOnSheet;
            _printItemSelection.Caption = (isSelectedOnSheet
                                              ? "Confirm " + BrowseSelectionCaption + " selected on Sheet"
                                              : "Select " + BrowseSelectionCaption + " to print"); 
            _printItemSelection.SelectedItems = sheetValues;
            _printItemSelection.HelpPage = HelpPage;

            BrowseDataResult result = _printItemSelection.BrowseData();

            // A null DataRows means the browse was cancelled, and the caller then stops without
            // printing.
            if (result.DataRows != null)
            {
                return (true, result.DataRows.Cast<string>().ToList());
            }

            return (false, null);
        }

        protected override List<string> GetAllValuesOnSheet()
        {
            var businessObject = ExceleratorServicesBase.LoadSheet();
            // Skips null rows and null keys; PrimaryRange is compiled once per row, which costs
            // time on large sheets.
            return ((BusinessDTO) businessObject)?.Children.Cast<TDTO>().Where(x => x != null)
                .Select(x => PrimaryRange.Compile().Invoke(x)).Where(x => x != null).Select(x => x.ToString())
                .ToList();
        }
    }
}
