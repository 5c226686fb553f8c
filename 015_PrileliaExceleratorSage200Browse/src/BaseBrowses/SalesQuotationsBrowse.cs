/*
 * Quotation variant of the sales order browse. It changes the document type, caption and settings
 * file, and adds an opportunity ID to the main fetch arguments. Each view model initialisation
 * refreshes the opportunity ID by passing the browse's Index to the injected function, and it
 * defaults to -1 when no function was given. CreateDataArgs copies that value into the fetch
 * arguments, so it reflects the last initialisation.
 */
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types.Browse;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Browses.BaseBrowses
{
    public class SalesQuotationsBrowse : SalesQuotationsBrowse<QuotationDTO, QuotationItemDTO>
    {
        public SalesQuotationsBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, Func<int, int> getOpportunityID, Func<OrderDataServiceArgs, List<OrderDTO>> getSelectedFunc, IBrowseServiceBaseParams orderBrowseBaseAggregate)
        : base(getDataFunc,metadataFunc, getOpportunityID, getSelectedFunc, orderBrowseBaseAggregate)
        {
        }
    }

    public class SalesQuotationsBrowse<TOrder, TDetail> : SalesOrderBrowse<TOrder, TDetail> where TOrder : SalesOrderDTOBase where TDetail : SalesOrderItemDTO
    {
        /// <summary>
        /// IIf evaluates both names and returns the chosen one as object. A download gives
        /// "SalesQuotationsDownload" followed by FileNamePostFix.
        /// </summary>
        protected override string SettingsFileName { get => Conversions.ToString(Interaction.IIf(IsDownload, (object)$"SalesQuotationsDownload{FileNamePostFix}", (object)$"SalesQuotationsBrowse{FileNamePostFix}")); }

        /// <summary>
        /// Optional: when null, no opportunity is looked up.
        /// </summary>
        private Func<int, int> _getOpportunityID;
        private int _opportunityID;

        public SalesQuotationsBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, Func<int, int> getOpportunityID, Func<OrderDataServiceArgs, List<OrderDTO>> getSelectedFunc, IBrowseServiceBaseParams orderBrowseBaseAggregate)
        : base(getDataFunc,metadataFunc, getSelectedFunc, orderBrowseBaseAggregate)
        {
            _getOpportunityID = getOpportunityID;
        }

        protected override SalesOrderTypeEnum SalesOrderType { get => SalesOrderTypeEnum.Quotation; }

        protected override string CaptionText { get => "Sales Quotations"; }

        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();

            // Reset on every initialisation so that an earlier browse's opportunity does not carry
            // over.
            _opportunityID = -1;

            if (_getOpportunityID != null)
            {
                _opportunityID = _getOpportunityID(Index);
            }
        }

        protected override OrderDataServiceArgs CreateDataArgs(IEnumerable<string> getTheseFields, OrderStatusFetchEnum orderStatusStatus, string accountName, bool isHeaderOnly)
        {
            // Only the main fetch carries OpportunityID; the selected-data arguments below do not.
            return new QuotationsDataServiceArgs(getTheseFields, orderStatusStatus, accountName, SalesOrderType) { HeaderOnly = isHeaderOnly, OpportunityID = _opportunityID };
        }

        protected override OrderDataServiceArgs CreateSelectedDataArgs(List<object> getTheseCodes, bool isHeaderOnly)
        {
            return new QuotationsDataServiceArgs(getTheseCodes, isHeaderOnly) { SalesOrderDocumentType = SalesOrderType };
        }
    }
}
