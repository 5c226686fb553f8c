/*
 * Sales order browse that binds the Order base to sales order DTOs. It builds the fetch argument
 * objects and stamps them with a document type. Subclasses switch to quotations by overriding
 * SalesOrderType and CaptionText, while the non-generic class fixes the DTO types.
 */
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Excelerator.Sage200.Browses.BaseBrowses
{
    /// <summary>
    /// Closes the generic browse over SalesOrderDTO and SalesOrderItemDTO.
    /// </summary>
    public class SalesOrderBrowse : SalesOrderBrowse<SalesOrderDTO, SalesOrderItemDTO>
    {
        public SalesOrderBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, Func<OrderDataServiceArgs, List<OrderDTO>> getSelectedFunc, IBrowseServiceBaseParams orderBrowseBaseAggregate)
        : base(getDataFunc,metadataFunc,getSelectedFunc, orderBrowseBaseAggregate)
        {
        }
    }

    public class SalesOrderBrowse<TOrder, TDetail> : Order<TOrder, TDetail>, ISalesOrderBrowse where TOrder : SalesOrderDTOBase where TDetail : SalesOrderItemDTO
    {
        public delegate SalesOrderBrowse Factory();

        /// <summary>
        /// A download gives "SalesOrdersSalesOrderDownload" followed by FileNamePostFix, and a
        /// browse gives "SalesOrdersSalesOrderBrowse" followed by the postfix.
        /// </summary>
        protected override string SettingsFileName { get => IsDownload ? $"{"SalesOrders"}Sales{"Order"}{"Download"}{FileNamePostFix}" : $"{"SalesOrders"}Sales{"Order"}{"Browse"}{FileNamePostFix}"; }

        public SalesOrderBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, Func<OrderDataServiceArgs, List<OrderDTO>> getSelectedFunc, IBrowseServiceBaseParams orderBrowseBaseAggregate)
        : base(getDataFunc, metadataFunc,(dataArgs)=>getSelectedFunc((OrderDataServiceArgs)(object)dataArgs).Select(x=>(object)x).ToList(),orderBrowseBaseAggregate)
        {
        }

        protected override OrderDataServiceArgs CreateDataArgs(IEnumerable<string> getTheseFields, OrderStatusFetchEnum orderStatusStatus, string accountName, bool isHeaderOnly)
        {
            // The header-only flag is copied into the arguments, so the service knows whether to
            // fetch detail lines.
            return new SalesOrderDataServiceArgs(getTheseFields, orderStatusStatus, accountName, SalesOrderType) { HeaderOnly = isHeaderOnly };
        }

        protected override OrderDataServiceArgs CreateSelectedDataArgs(List<object> getTheseCodes, bool isHeaderOnly)
        {
            // The selected-data arguments carry the document type as well, so quotation subclasses
            // fetch quotation documents.
            return new SalesOrderDataServiceArgs(getTheseCodes, isHeaderOnly) { SalesOrderDocumentType = SalesOrderType };
        }

        protected virtual SalesOrderTypeEnum SalesOrderType { get => SalesOrderTypeEnum.SalesOrder; }//override for Quotes

        protected override string CaptionText => "Sales Orders";//override for quotes
    }
}
