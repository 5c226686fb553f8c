/*
 * Warehouse browse for order detail rows that asks the stock browse service for warehouses tied to
 * the row's Code cell and writes the chosen warehouse code back into the cell being browsed.
 */
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Types;
using System;

namespace Prilelia.Excelerator.Sage200.Browses.SOP
{
    public class WarehousesBrowse<TDetail> : CodeAndNameItemsBrowseNew where TDetail : OrderStandardItemDTO
    {
        private readonly ISTBrowseServices _stBrowseServices;

        public WarehousesBrowse(ISTBrowseServices stBrowseServices, IBrowseServiceBaseParams browseServiceBaseParams) : base(browseServiceBaseParams)
        {
            _stBrowseServices = stBrowseServices ?? throw new ArgumentNullException(nameof(stBrowseServices));
        }

        protected override string FormCaption => "Warehouses";

        protected override System.Collections.Generic.IList<CodeAndNameDTO> GetData()
        {
            var code = Convert.ToString(SpreadsheetIOAPI.GetValue<TDetail>(Index, x => x.Code));

            // A blank or missing Code cell is passed on as an empty string rather than null.
            if (code == null)
                code = string.Empty;

            return _stBrowseServices.GetWarehouses(code);
        }

        protected override void CopyResults(int lineIndex, CodeAndNameDTO resultSet)
        {
            // Only the code is written; the warehouse name is not copied.
            SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange, resultSet.Code);
        }
    }
}
