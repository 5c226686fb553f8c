/*
 * Base browse for choosing a bin, optionally limited to the warehouse and stock item already on
 * the current spreadsheet row. Derived classes supply the columns to write to, the warehouse
 * browse that locates the warehouse column, and the stock transfers API. ConfigureBrowse shapes
 * the columns, caption and form from what the row holds, and GetData asks the API for matching
 * bins. CopyResults writes the chosen bin, its warehouse details and its stock figures back to the
 * row.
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
using Prilelia.Sage200.Finance.Server.Types.StockTransfer;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.StockTransfers.Browses
{
    public abstract class Bin : SimpleBrowseBase<BinBrowseDTO>
    {
        private readonly BrowseFormFactory _formFactory = new BrowseFormFactory();

        protected override bool SupportsV2FilterAnticipation { get; } = true;
        /// <summary>
        /// These expressions name the sheet columns that receive the bin name and the free and
        /// allocated stock figures.
        /// </summary>
        protected abstract Expression<Func<StockTransferDTO, object>> GetBin { get; }
        protected abstract Expression<Func<StockTransferDTO, object>> GetFreeStock { get; }
        protected abstract Expression<Func<StockTransferDTO, object>> GetAllocatedStock { get; }
        protected abstract Warehouse WarehouseBrowse { get; }
        protected abstract IStockTransfersAPI StockTransfersAPI { get; }

        protected Bin(IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
            /* Empty. */
        }

        protected override void ConfigureBrowse()
        {
            SetItemSource();
            ItemSource.PropertiesToDisplay.Clear();

            var width = 600;
            var title = "All warehouses and bins";

            // The warehouse column is located through the warehouse browse, so each subclass reads
            // it from its own column.
            var warehouse = SpreadsheetIOAPI.GetValue<StockTransferDTO>(Index, WarehouseBrowse.GetWarehouse())?.ToString();

            var warehouseCodeIsEmpty = String.IsNullOrWhiteSpace(warehouse);
            // With no warehouse the list spans all warehouses, so a Warehouse column is needed to
            // tell bins apart.
            if (warehouseCodeIsEmpty)
            {
                AddCol("Warehouse", x => x.Warehouse, DataGridUnitType.Proportional);
            }
            else
            {
                title = "Bins in warehouse " + warehouse;
            }

            AddCol("Bin", x => x.Name, DataGridUnitType.Proportional);

            // The caption is set before the stock code check, so it keeps the warehouse-only
            // wording while the form title may change below.
            ItemSource.Caption = title;

            var stockCode = SpreadsheetIOAPI.GetValue<StockTransferDTO>(Index, x => x.StockCode)?.ToString();

            // A stock code adds the stock columns and widens the form from 600 to 700. For
            // example, warehouse W1 and item ABC give the title "Bins in warehouse W1 containing
            // item ABC".
            if (!String.IsNullOrWhiteSpace(stockCode))
            {
                AddNumberCol("Allocated Stock", dto => dto.AllocatedStock);
                AddNumberCol("Free Stock", dto => dto.FreeStock);

                width = 700;

                if (warehouseCodeIsEmpty)
                {
                    title = $"Warehouses and bins containing item {stockCode}";
                }
                else
                {
                    title = $"Bins in warehouse {warehouse} containing item {stockCode}";
                }
            }

            // The lambda runs when the form is created and uses the final width and title.
            _formFactory.ChangeForm = form =>
            {
                form.OverrideWidth = width;
                form.OverrideHeight = 600;
                form.Title = title;
            };
            BrowseFormFactory = _formFactory;
        }

        private bool ShowWarehouse()
        {
            var warehouse = SpreadsheetIOAPI.GetValue<StockTransferDTO>(Index, WarehouseBrowse.GetWarehouse());

            return String.IsNullOrWhiteSpace(warehouse?.ToString());
        }

        private void AddNumberCol(string caption, Expression<Func<BinBrowseDTO, object>> expression)
        {
            AddCol(caption, expression, alignment: HorizontalAlignment.Right);
        }

        private void AddCol(string caption, Expression<Func<BinBrowseDTO, object>> expression,
            DataGridUnitType widthType = DataGridUnitType.Auto,
            HorizontalAlignment? alignment = null)
        {
            var columnInfo = ColumnFactory.Create(caption, expression).SetColumnWidthType(widthType);
            if (alignment != null)
            {
                columnInfo.Alignment = new HorizontalAlignmentConverter().Convert(alignment);
            }

            ItemSource.PropertiesToDisplay.Add(columnInfo);
        }

        private void SetItemSource()
        {
            if (ItemSource == null)
                ItemSource = new ItemSource<BinBrowseDTO>();
        }

        /// <summary>
        /// The bin name is always written. Warehouse fields are written only when the chosen row
        /// has a warehouse: FindWarehouse looks it up with the row's stock code, and the warehouse
        /// browse writes it without clearing other cells.
        /// </summary>
        protected override void CopyResults(int useIndex, BinBrowseDTO resultSet)
        {
            SpreadsheetIOAPI.PutValue(useIndex, GetBin, resultSet.Name);

            var warehouse = resultSet.Warehouse;

            if (!String.IsNullOrWhiteSpace(warehouse))
            {
                var stockCode = SpreadsheetIOAPI.GetValue<StockTransferDTO>(Index, x => x.StockCode)?.ToString();
                var warehouseBrowse = StockTransfersAPI.FindWarehouse(stockCode, warehouse);

                WarehouseBrowse.CopyResultWithoutClearing(SpreadsheetIOAPI, useIndex, warehouseBrowse);
            }

            // The two stock figures are written together or cleared together, so if either one is
            // null both cells are cleared.
            if (resultSet.FreeStock != null && resultSet.AllocatedStock != null)
            {
                SpreadsheetIOAPI.PutValue(useIndex, GetFreeStock, (double?)resultSet.FreeStock);
                SpreadsheetIOAPI.PutValue(useIndex, GetAllocatedStock, (double?)resultSet.AllocatedStock);
            }
            else
            {
                SpreadsheetIOAPI.ClearRange(GetFreeStock, useIndex);
                SpreadsheetIOAPI.ClearRange(GetAllocatedStock, useIndex);
            }
        }

        protected override string PrimaryColumnValue(BinBrowseDTO dto)
        {
            return dto.Name;
        }

        /// <summary>
        /// Both values come from the current row and are passed to the API as read, which may be
        /// null.
        /// </summary>
        protected override IList<BinBrowseDTO> GetData()
        {
            var warehouse = SpreadsheetIOAPI.GetValue<StockTransferDTO>(Index, WarehouseBrowse.GetWarehouse())?.ToString();

            var stockCode = SpreadsheetIOAPI.GetValue<StockTransferDTO>(Index, x => x.StockCode)?.ToString();

            return StockTransfersAPI.GetBins(warehouse, stockCode);
        }
    }
}
