/*
 * Lists the units a stock item can be sold in. It first reads the stock code from the current
 * spreadsheet order line, then asks the stock browse services for that item's units.
 */
using System.Collections.Generic;
using System.Linq.Expressions;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses.BaseBrowses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Exceptions;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Browses.SOP
{
    public class SellingUnitsBrowse<TDetail>:BuyingSellingUnitsBaseBrowse where TDetail: OrderStandardItemDTO
    {
        #region Private Fields

        private readonly ISTBrowseServices _stBrowseServices;

        #endregion

        #region Constructor

        public SellingUnitsBrowse(ISTBrowseServices stBrowseServices, IBrowseServiceBaseParams browseExceleratorBaseParams) 
            : base(browseExceleratorBaseParams)
        {
            _stBrowseServices = stBrowseServices ?? throw new System.ArgumentNullException(nameof(stBrowseServices));
        }

        #endregion

        #region Implementation of AbstractCodeAndDescriptorBrowse

        protected override IList<CodeAndNameDTO> GetData()
        {
            // Reads the Code member of the TDetail row at Index, so the browse only works once the
            // line's stock code is filled in.
            string stockCode = SpreadsheetIOAPI.GetValue<string, TDetail>(Index, x=>x.Code);
            if(string.IsNullOrWhiteSpace(stockCode))
                throw new ExceleratorException("You must enter a stock code first");

            return _stBrowseServices.GetStockItemUnits(stockCode);
        }

        #endregion
    }
}
