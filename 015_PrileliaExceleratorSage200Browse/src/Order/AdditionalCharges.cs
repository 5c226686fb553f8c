/*
 * Lets the user pick one or more additional-charge stock items for an order of a given type and
 * writes them into sheet rows. GetData asks the browse services server for the charges of
 * _orderType, and ConfigureBrowse shows them with a code column and a name column. CopyResults
 * fills the order-detail columns of type T for an item. The row index and expressions go to
 * SpreadsheetIOAPI, so T decides which sheet columns receive the values.
 */
using System.Collections.Generic;
using System.Linq.Expressions;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using DataGridTextColumn = System.Windows.Controls.DataGridTextColumn;

namespace Prilelia.Excelerator.Sage200.Browses.Order
{
    public class AdditionalCharges<T> : SimpleBrowseBase<StockBrowseDTO>, IAdditionalChargesBrowse where T : OrderStandardItemDTO
    {
        /// <summary>
        /// Passed unchanged to GetAdditionalCharges, where it decides which charges are offered.
        /// </summary>
        private readonly string _orderType;
        private readonly IBrowseServicesServer _browseServicesServer;

        protected override bool SupportsV2FilterAnticipation { get; } = true;
        public AdditionalCharges(IBrowseServiceParams browseServiceParams, string orderType) : base(browseServiceParams)
        {
            _browseServicesServer = browseServiceParams.BrowseServicesServer;
            _orderType = orderType;
        }

        protected override void ConfigureBrowse()
        {
            ColumnFactory<StockBrowseDTO> colFactory = new ColumnFactory<StockBrowseDTO>();
            ItemSource.PropertiesToDisplay.Add(new ColumnDetails("Stock Code", nameof(StockBrowseDTO.Code)));
            ItemSource.PropertiesToDisplay.Add(new ColumnDetails("Name", nameof(StockBrowseDTO.Name)));
            // Several charges can be chosen at once, and CopyResults handles a single item
            // together with its row index.
            IsMultiSelectionAllowed = true;
            ItemSource.Caption = "Additional Charges";
        }

        protected override void CopyResults(int useIndex, StockBrowseDTO resultSet)
        {
            // Each call writes one value to row useIndex, in the column that the expression on T
            // maps to. For example, x => x.Code receives resultSet.Code, and both tax code columns
            // receive DefaultTaxCode.
            SpreadsheetIOAPI.PutValue<T>(useIndex, x => x.Code,                    resultSet.Code);
            SpreadsheetIOAPI.PutValue<T>(useIndex, x => x.Warehouse,               resultSet.DefaultWarehouse);
            SpreadsheetIOAPI.PutValue<T>(useIndex, x => x.ItemDescription,         resultSet.StockItemDescription);
            SpreadsheetIOAPI.PutValue<T>(useIndex, x => x.Name,                    resultSet.Name);
            SpreadsheetIOAPI.PutValue<T>(useIndex, x => x.Unit,                    resultSet.Unit);
            SpreadsheetIOAPI.PutValue<T>(useIndex, x => x.TaxCode,                 resultSet.DefaultTaxCode);
            SpreadsheetIOAPI.PutValue<T>(useIndex, x => x.TaxCodeShort,            resultSet.DefaultTaxCode);
        }

        protected override string PrimaryColumnValue(StockBrowseDTO dto)
        {
            // The stock code is the value the base class uses as this row's primary column.
            return dto.Code;
        }

        private void SetItemSource()
        {
            if (ItemSource == null)
            {
                ItemSource = new ItemSource<StockBrowseDTO>();
            }
        }

        protected override IList<StockBrowseDTO> GetData() => _browseServicesServer.GetAdditionalCharges(_orderType);
    }
}
