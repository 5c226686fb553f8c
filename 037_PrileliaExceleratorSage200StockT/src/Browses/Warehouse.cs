/*
 * Abstract warehouse browse over WarehouseBrowseDTO; subclasses supply StockTransferDTO
 * expressions that say which sheet cells receive each value. ConfigureBrowse and GetData both read
 * the StockCode of the current row (Index). When it is blank, every warehouse is listed with name
 * and description in a 600 by 600 form. Otherwise the warehouses for that code are listed with
 * seven stock columns. On selection, CopyResults writes the name and quantities into the row, then
 * clears the subclass's ClearRanges cells.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.StockTransfer;
using Prilelia.Sage200.Finance.Types;
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.Windows;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.Converters;
using static Prilelia.Excelerator.Types.Browse.ColumnDetails;
using HorizontalAlignment = System.Windows.HorizontalAlignment;

namespace Prilelia.Excelerator.Sage200.StockTransfers.Browses
{
    public abstract class Warehouse : SimpleBrowseBase<WarehouseBrowseDTO>
    {
        /// <summary>
        /// One factory per instance; ConfigureBrowse replaces its ChangeForm on each call and then
        /// assigns it to BrowseFormFactory.
        /// </summary>
        private readonly BrowseFormFactory _formFactory = new BrowseFormFactory();
        private readonly IStockTransfersAPI _stockTransfersAPI;

        /// <summary>
        /// Each of these getters is called once per copy in CopyResultWithoutClearing to find the
        /// target cell for one value.
        /// </summary>
        public abstract Expression<Func<StockTransferDTO, object>> GetWarehouse();

        public abstract Expression<Func<StockTransferDTO, object>> GetOnOrder();

        public abstract Expression<Func<StockTransferDTO, object>> GetFreeStock();

        public abstract Expression<Func<StockTransferDTO, object>> GetAllocated();

        public abstract Expression<Func<StockTransferDTO, object>> GetTotalInStock();

        public abstract Expression<Func<StockTransferDTO, object>> GetReorderLevel();

        public abstract Expression<Func<StockTransferDTO, object>> GetMinimumLevel();

        public abstract Expression<Func<StockTransferDTO, object>> GetMaximumLevel();

        protected override bool SupportsV2FilterAnticipation { get; } = true;

        protected Warehouse(IStockTransfersAPI stockTransfersAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
            _stockTransfersAPI = stockTransfersAPI ?? throw new ArgumentNullException(nameof(stockTransfersAPI));
        }

        /// <summary>
        /// The cast to string throws InvalidCastException if the cell holds a non-null value of
        /// another type.
        /// </summary>
        private string GetStockCode()
        {
            var value = SpreadsheetIOAPI.GetValue<StockTransferDTO>(Index, x => x.StockCode);
            if (value == null)
            {
                return null;
            }

            return (string)value;
        }

        protected override void ConfigureBrowse()
        {
            // ItemSource must exist before PropertiesToDisplay is cleared below.
            SetItemSource();

            // Clearing first stops a repeat configure from adding every column a second time.
            ItemSource.PropertiesToDisplay.Clear();

            ItemSource.Caption = "All warehouses";

            AddCol("Warehouse", x => x.Name);
            AddCol("Description", x => x.Description, DataGridUnitType.Star);

            // GetData reads the same row, so the columns chosen here match the data that is
            // loaded.
            var stockCode = GetStockCode();
            if (string.IsNullOrWhiteSpace(stockCode) == false)
            {
                AddNumberCol("On order", x => x.OnOrder);
                AddNumberCol("Allocated stock", x => x.Allocated);
                AddNumberCol("Free stock", x => x.FreeStock);
                AddNumberCol("Total in stock", x => x.TotalInStock);
                AddNumberCol("Reorder level", x => x.ReorderLevel);
                AddNumberCol("Minimum level", x => x.MinimumLevel);
                AddNumberCol("Maximum level", x => x.MaximumLevel);

                // The lambda captures stockCode as read here, so the title names the code from
                // configure time.
                _formFactory.ChangeForm = (BrowseForm frm) =>
                {
                    frm.Title = $"Warehouses containing stock item {stockCode}";
                };
            }
            else
            {
                _formFactory.ChangeForm = (BrowseForm form) =>
                {
                    // The fixed size is set only for the all-warehouses case; the per-item form
                    // keeps its default size.
                    form.OverrideWidth = 600;
                    form.OverrideHeight = 600;
                    form.Title = "All warehouses";
                };
            }

            BrowseFormFactory = _formFactory;
        }

        private void AddNumberCol(string caption, Expression<Func<WarehouseBrowseDTO, object>> expression)
        {
            AddCol(caption, expression, DataGridUnitType.Auto, HorizontalAlignment.Right);
        }

        private void AddCol(string caption,
                            Expression<Func<WarehouseBrowseDTO, object>> expression,
                            DataGridUnitType widthType = DataGridUnitType.Auto,
                            HorizontalAlignment? alignment = null)
        {
            // Columns default to Auto width; Description alone uses Star so that it fills the
            // spare space.
            var colDetails = ColumnFactory.Create(caption, expression)
                                          .SetColumnWidthType(widthType);

            if (alignment.HasValue)
            {
                // The converter runs only when an alignment is passed, which here means the
                // right-aligned number columns.
                colDetails.Alignment = new HorizontalAlignmentConverter().Convert(alignment);
            }

            ItemSource.PropertiesToDisplay.Add(colDetails);
        }

        /// <summary>
        /// Keeps any existing source, and a subclass may override this to supply its own.
        /// </summary>
        protected virtual void SetItemSource()
        {
            if (ItemSource == null)
            {
                ItemSource = new ItemSource<WarehouseBrowseDTO>();
            }
        }

        protected override void CopyResults(int useIndex, WarehouseBrowseDTO resultSet)
        {
            // Values are written first and ClearRanges is applied after, so a cell that is both
            // written and listed in ClearRanges ends up cleared. A null ClearRanges means nothing
            // is cleared.
            CopyResultWithoutClearing(SpreadsheetIOAPI, useIndex, resultSet);

            if (ClearRanges != null)
            {
                foreach (var clearRangeExpr in ClearRanges)
                {
                    SpreadsheetIOAPI.ClearRange(clearRangeExpr, useIndex);
                }
            }
        }

        private void PutOrIgnore(int idx, Expression<Func<StockTransferDTO, object>> expr, double? value)
        {
            // A null value leaves the target cell as it is instead of overwriting it.
            if (value.HasValue)
            {
                SpreadsheetIOAPI.PutValue(idx, expr, value.Value);
            }
        }

        public void CopyResultWithoutClearing(ISpreadsheetIOAPI ioAPI, int useIndex, WarehouseBrowseDTO resultSet)
        {
            // This replaces the browse's own SpreadsheetIOAPI with ioAPI, so later reads such as
            // GetStockCode use that sheet too.
            SpreadsheetIOAPI = ioAPI;
            SpreadsheetIOAPI.PutValue(useIndex, GetWarehouse(), resultSet.Name);
            PutOrIgnore(useIndex, GetOnOrder(), (double)resultSet.OnOrder);
            PutOrIgnore(useIndex, GetFreeStock(), (double)resultSet.FreeStock);
            PutOrIgnore(useIndex, GetAllocated(), (double)resultSet.Allocated);
            PutOrIgnore(useIndex, GetTotalInStock(), (double)resultSet.TotalInStock);
            PutOrIgnore(useIndex, GetReorderLevel(), (double)resultSet.ReorderLevel);
            PutOrIgnore(useIndex, GetMinimumLevel(), (double)resultSet.MinimumLevel);
            PutOrIgnore(useIndex, GetMaximumLevel(), (double)resultSet.MaximumLevel);
        }

        /// <summary>
        /// The name is the primary value, and it is the same value written to the warehouse cell.
        /// </summary>
        protected override string PrimaryColumnValue(WarehouseBrowseDTO dto)
        {
            return dto.Name;
        }

        protected abstract Expression<Func<StockTransferDTO, object>>[] ClearRanges { get; }

        protected override IList<WarehouseBrowseDTO> GetData()
        {
            var stockCode = GetStockCode();

            // A blank or missing stock code means the unfiltered warehouse list; otherwise the API
            // is asked only for warehouses tied to that code.
            if (string.IsNullOrWhiteSpace(stockCode))
            {
                return _stockTransfersAPI.GetWarehouses();
            }

            return _stockTransfersAPI.GetWarehouses(stockCode);
        }
    }
}
