/*
 * Lets the user pick batch or serial numbers for the stock item on the current spreadsheet row and
 * writes the chosen details back to that row. ConfigureBrowse reads the stock code and asks the
 * stock transfers API whether the item is batch or serial tracked. It then builds the matching
 * columns and form settings. GetData fetches candidate rows for the stock code, warehouse and bin,
 * and CopyResults writes each selected row's fields into the sheet, clearing cells whose value is
 * null.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.Windows;
using Prilelia.Excelerator.Types.Browse;
using static Prilelia.Excelerator.Types.Browse.ColumnDetails;
using HorizontalAlignment = System.Windows.HorizontalAlignment;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.Converters;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.StockTransfers.Browses
{
    public class BatchSerialNo : SimpleBrowseBase<StockTransferDetailDTO>
    {
        private readonly IStockTransfersAPI _stockTransfersAPI;

        public BatchSerialNo(IStockTransfersAPI stockTransfersAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) 
            : base(browseExceleratorBaseParams)
        {
            _stockTransfersAPI = stockTransfersAPI ?? throw new ArgumentNullException(nameof(stockTransfersAPI));
        }


        /// <summary>
        /// Walks upward from the current row (Index) to row 1 and returns the first non-null value
        /// of the given column as a string, or null if every one of those rows is empty. For
        /// example, with Index 5 and a stock code only in row 3, rows 5 and 4 yield null and the
        /// result is row 3's code. This lets a row pick up a stock code, warehouse or bin written
        /// on an earlier row.
        /// </summary>
        private string GetRelatedItem(Expression<Func<StockTransferDTO, object>> expr)
        {
            string value = null;
            for (var i = Index; i >= 1; i--)
            {
                var firstValue = SpreadsheetIOAPI.GetValue(i, expr);
                if (firstValue != null)
                {
                    value = firstValue.ToString();
                }

                if (value != null)
                {
                    break;
                }
            }

            return value;
        }


        protected override void ConfigureBrowse()
        {
            SetItemSource();
            ItemSource.PropertiesToDisplay.Clear();
            ItemSource.Caption = "Bactch/Serial Numbers";

            int width = 600;
            // The stock code decides the column layout, so without one the browse cannot be built
            // and an exception stops it.
            var stockCode = GetRelatedItem(st => st.StockCode);
            if (stockCode == null)
            {
                throw new Exception("Select a stock code");
            }

            TraceableType traceableType = _stockTransfersAPI.GetTraceableType(stockCode);
            string title = string.Empty;
            // Batch items show quantity available, while serial items show supplier, dates,
            // allocation and quantity instead. Any other traceable type adds no columns and leaves
            // the title empty.
            switch (traceableType)
            {
                case TraceableType.Batch:
                    AddCol("Batch No", dto => dto.BatchSerialNumber, DataGridUnitType.Proportional);
                    AddCol("Sell By", dto => dto.SellBy, DataGridUnitType.Auto);
                    AddNumberCol("Qty Available", dto => dto.QuantityAvailable);
                    title = "Batch Numbers";
                    break;
                case TraceableType.Serial:
                    AddCol("Serial No", dto => dto.BatchSerialNumber, DataGridUnitType.Proportional);
                    AddCol("Sell By", dto => dto.SellBy, DataGridUnitType.Auto);
                    AddCol("Supplier", dto => dto.Supplier, DataGridUnitType.Auto);
                    AddCol("Received", dto => dto.Received);
                    AddCol("Use by", dto => dto.UseBy);
                    AddCol("Allocated", dto => dto.Allocated);
                    AddCol("Quantity", dto => dto.Quantity);
                    title = "Serial Numbers";
                    break;
            }

            // Several batch or serial numbers can be chosen at once.
            IsMultiSelectionAllowed = true;
            // The lambda runs later, when BrowseFormFactory.CreateBrowseForm builds the form, and
            // reads the captured width and title at that time.
            _formFactory.ChangeForm = form =>
            {
                form.OverrideWidth = width;
                form.OverrideHeight = 600;
                form.Title = title;
            };
            BrowseFormFactory = _formFactory;
        }

        private void AddNumberCol(string caption, Expression<Func<StockTransferDetailDTO, object>> expression)
        {
            AddCol(caption, expression, alignment: HorizontalAlignment.Right);
        }

        private void AddCol(string caption, Expression<Func<StockTransferDetailDTO, object>> expression, 
            DataGridUnitType widthType = DataGridUnitType.Auto,
            HorizontalAlignment? alignment = null)
        {
            // Width type defaults to Auto. An alignment, when given, is converted by
            // HorizontalAlignmentConverter before it is stored on the column.
            var columnInfo = ColumnFactory.Create(caption, expression).SetColumnWidthType(widthType);
            if (alignment != null)
            {
                columnInfo.Alignment = new HorizontalAlignmentConverter().Convert(alignment);
            }

            ItemSource.PropertiesToDisplay.Add(columnInfo);
        }

        /// <summary>
        /// An existing item source is kept, so repeated configuration only resets its columns
        /// (cleared in ConfigureBrowse) rather than replacing the source.
        /// </summary>
        private void SetItemSource()
        {
            if (ItemSource == null)
                ItemSource = new ItemSource<StockTransferDetailDTO>();
        }


        private readonly BrowseFormFactory _formFactory = new BrowseFormFactory();

        /// <summary>
        /// A null value clears the target cell so a value from an earlier selection is not left
        /// behind. Non-null strings are written as they are.
        /// </summary>
        private void PutOrClear(int useIndex, Expression<Func<StockTransferDetailDTO, object>> expr, string value)
        {
            if (value != null)
            {
                SpreadsheetIOAPI.PutValue(useIndex, expr, value);
            }
            else
            {
                SpreadsheetIOAPI.ClearRange(expr, useIndex);
            }
        }


        /// <summary>
        /// Decimals are cast to double? before being passed to PutValue.
        /// </summary>
        private void PutOrClear(int useIndex, Expression<Func<StockTransferDetailDTO, object>> expr, decimal? value)
        {
            if (value != null)
            {
                SpreadsheetIOAPI.PutValue(useIndex, expr, (double?) value);
            }
            else
            {
                SpreadsheetIOAPI.ClearRange(expr, useIndex);
            }
        }

        private void PutOrClear(int useIndex, Expression<Func<StockTransferDetailDTO, object>> expr, DateTime? value)
        {
            if (value != null)
            {
                SpreadsheetIOAPI.PutValue(useIndex, expr, value);
            }
            else
            {
                SpreadsheetIOAPI.ClearRange(expr, useIndex);
            }
        }

        /// <summary>
        /// Booleans are written through the column's Excel metadata field, looked up from the
        /// expression, rather than through the expression itself.
        /// </summary>
        private void PutOrClear(int useIndex, Expression<Func<StockTransferDetailDTO, object>> expr, bool? value)
        {
            if (value != null)
            {
                ExcelMetaDataField metaField = ExcelMetaData().Item(expr);
                SpreadsheetIOAPI.PutValue(useIndex, metaField, (bool) value);
            }
            else
            {
                SpreadsheetIOAPI.ClearRange(expr, useIndex);
            }
        }

        /// <summary>
        /// Writes each field of the chosen row into sheet row useIndex, clearing any field that is
        /// null.
        /// </summary>
        protected override void CopyResults(int useIndex, StockTransferDetailDTO resultSet)
        {
            PutOrClear(useIndex, dto => dto.Allocated, resultSet.Allocated);
            PutOrClear(useIndex, dto => dto.BatchSerialNumber, resultSet.BatchSerialNumber);
            PutOrClear(useIndex, dto => dto.QuantityAvailable, resultSet.QuantityAvailable);
            PutOrClear(useIndex, dto => dto.Received, resultSet.Received);
            PutOrClear(useIndex, dto => dto.SellBy, resultSet.SellBy);
            PutOrClear(useIndex, dto => dto.Supplier, resultSet.Supplier);
            PutOrClear(useIndex, dto => dto.UseBy, resultSet.UseBy);
        }

        protected override bool SupportsV2FilterAnticipation => true;

        /// <summary>
        /// The batch or serial number identifies a row in the browse.
        /// </summary>
        protected override string PrimaryColumnValue(StockTransferDetailDTO dto)
        {
            return dto.BatchSerialNumber;
        }

        /// <summary>
        /// Each key is found separately via GetRelatedItem, so the warehouse, bin and stock code
        /// may come from different rows at or above Index. Each value is passed to the API as
        /// found, null included.
        /// </summary>
        protected override IList<StockTransferDetailDTO> GetData()
        {
            var warehouseCode = GetRelatedItem(dto => dto.StockLocation.Warehouse);
            var binCode = GetRelatedItem(dto => dto.StockLocation.BinDTO.Bin);
            var stockCode = GetRelatedItem(dto => dto.StockCode);
            return _stockTransfersAPI.GetDetails(stockCode, warehouseCode, binCode);
        }
    }
}
