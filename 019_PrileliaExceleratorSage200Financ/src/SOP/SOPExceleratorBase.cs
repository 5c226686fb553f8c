using System.Linq;
using Microsoft.VisualBasic.CompilerServices;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Finance
{
    /// <summary>
    /// Base of the sales order processing sheets (orders, quotations, returns, invoices): an order
    /// sheet of the "SOP" order type whose values are priced by the order API.
    /// </summary>
    public abstract class SOPExceleratorBase<TOrder, TDetail, TBase> : OrderExcelerator<TOrder, TDetail, TBase>
        where TOrder : SalesOrderDTOBase
        where TDetail : SalesOrderItemDTO
        where TBase : SalesOrderBaseDTOBase
    {
        private readonly IOrderAPI _orderAPI;

        protected SOPExceleratorBase(IOrderExceleratorServiceAggregate serviceAggregate)
            : base(serviceAggregate, "SOP")
        {
            _orderAPI = (IOrderAPI)serviceAggregate.BusinessAPI;
        }

        /// <summary>The progress text shown while the documents are saved.</summary>
        protected virtual string SaveProgressMessageDescription => "Saving Order...";

        protected override bool AllowToSaveFileAfterPost => true;

        /// <summary>
        /// Prices the sheet's lines through the order API and writes each line's net, tax and unit
        /// price back to its row; with any error nothing is written.
        /// </summary>
        protected override void InternalCalculateValues()
        {
            var excelDoc = ExceleratorServicesBase.LoadSheet();
            IsValidationMode = true;
            var dtoReturned = _orderAPI.CalculatePrices(excelDoc);
            if (dtoReturned.ErrorList.Count > 0)
            {
                HandleValidationErrors(dtoReturned.ErrorList);
                return;
            }

            foreach (var detail in dtoReturned.Children.Cast<TOrder>().SelectMany(x => x.Children.Cast<TDetail>()))
            {
                var row = Conversions.ToInteger(detail.SourceId);
                SpreadsheetIOAPI.PutValue<TDetail>(row, x => x.LineNet, (double?)detail.LineNet);
                SpreadsheetIOAPI.PutValue<TDetail>(row, x => x.LineTaxValue, (double?)detail.LineTaxValue);
                SpreadsheetIOAPI.PutValue<TDetail>(row, x => x.UnitPrice, (double?)detail.UnitPrice);
            }
        }
    }
}
