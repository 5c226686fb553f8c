/*
 * Assigns each sales order line a type, then optionally flags empty lines as ignored. SetLineType
 * decides the type from the line's code, a stock lookup through StockSDAO, its warehouse and its
 * quantity. InternalValidate then, when IgnoreZeroValue is set on an order that is not ignored,
 * marks Standard and Free Text lines lacking a non-zero quantity as ignored. Validation itself
 * always succeeds.
 */
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.SalesOrder.Server.Validation.Order
{
    public class LineTypeSetterValidator : DTOValidatorBase<SalesOrderDTO>
    {
        /// <summary>
        /// Must be assigned before validating any order that has a coded line, since SetLineType
        /// calls it for each such line.
        /// </summary>
        public IStockSDAO StockSDAO { get; set; }

        protected override bool InternalValidate(SalesOrderDTO objectToValidate)
        {
            // Types are set first because the zero-quantity pass below filters on them.
            SetLineType(objectToValidate);

            if (!objectToValidate.IsIgnored && objectToValidate.IgnoreZeroValue)
            {
                foreach (var line in objectToValidate.SalesOrderItemList)
                {
                    if (line.LineType != LineType.FreeText && line.LineType != LineType.Standard)
                    {
                        continue;
                    }

                    // A Standard or Free Text line is kept only when its quantity is set and
                    // non-zero.
                    if (line.LineQuantity.HasValue && line.LineQuantity.Value != 0)
                    {
                        continue;
                    }

                    line.IsIgnored = true;
                }
            }

            return true;
        }

        private void SetLineType(SalesOrderDTO orderDto)
        {
            if (orderDto == null)
            {
                return;
            }

            for (int index = 0; index < orderDto.SalesOrderItemList.Count; index++)
            {
                var lineItem = orderDto.SalesOrderItemList[index];

                // A line with a code that is a stock item, or that names a warehouse, is a Standard line
                if (!string.IsNullOrWhiteSpace(lineItem.Code))
                {
                    if (StockSDAO.GetStockItem(lineItem.Code) != null || !string.IsNullOrWhiteSpace(lineItem.Warehouse))
                    {
                        lineItem.LineType = LineType.Standard;
                    }
                    else
                    {
                        lineItem.LineType = LineType.AdditionalCharge;
                    }
                }
                else if (lineItem.LineQuantity.HasValue)
                {
                    lineItem.LineType = LineType.FreeText;
                }
                else
                {
                    lineItem.LineType = LineType.Comment;
                }
            }
        }
    }
}
