/*
 * Browses sales returns by reusing the sales order browse with the order type set to Return. The
 * generic class adds an opportunity lookup: a delegate given at construction is run against the
 * browse's Index each time the view model is initialised. The non-generic class fixes the DTO
 * types to ReturnDTO and ReturnItemDTO. It also picks a settings file depending on whether the
 * browse is used for download.
 */
using System;
using System.Collections.Generic;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types.Browse;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace Prilelia.Excelerator.Sage200.Browses.BaseBrowses
{
    public class SalesReturnsBrowse: SalesReturnsBrowse<ReturnDTO, ReturnItemDTO> 
    {
        public SalesReturnsBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, Func<int, int> getOpportunityID, Func<OrderDataServiceArgs, List<OrderDTO>> getSelectedFunc, IBrowseServiceBaseParams orderBrowseBaseAggregate) : base(getDataFunc, metadataFunc, getOpportunityID, getSelectedFunc, orderBrowseBaseAggregate)
        {

        }

        /// <summary>
        /// Both arguments are built before IIf chooses one. For example, with IsDownload true the
        /// name is "SalesReturnsDownload" followed by FileNamePostFix, and otherwise it is
        /// "SalesReturnsBrowse" with the same suffix.
        /// </summary>
        protected override string SettingsFileName => Conversions.ToString(Interaction.IIf(IsDownload, "SalesReturnsDownload" + FileNamePostFix, "SalesReturnsBrowse" + FileNamePostFix));
    }

    public class SalesReturnsBrowse<TOrder, TDetail> : SalesOrderBrowse<TOrder, TDetail> where TOrder : SalesOrderDTOBase where TDetail : SalesOrderItemDTO
    {
        private Func<int, int> _getOpportunityID;
        private int _opportunityID;

        public SalesReturnsBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, Func<int, int> getOpportunityID, Func<OrderDataServiceArgs, List<OrderDTO>> getSelectedFunc, IBrowseServiceBaseParams orderBrowseBaseAggregate) : base(getDataFunc, metadataFunc, getSelectedFunc, orderBrowseBaseAggregate)
        {
            _getOpportunityID = getOpportunityID;
        }
        
        protected override SalesOrderTypeEnum SalesOrderType => SalesOrderTypeEnum.Return;
        
        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();
            // Reset to -1 on every initialisation, so a null delegate never leaves a value from an
            // earlier initialisation behind.
            _opportunityID = -1;
            if (_getOpportunityID != null)
            {
                _opportunityID = _getOpportunityID.Invoke(Index);
            }
        }

        protected override string CaptionText => "Sales Returns";
    }
}
