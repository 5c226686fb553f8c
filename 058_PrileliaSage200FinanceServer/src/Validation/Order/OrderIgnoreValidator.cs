/*
 * Marks an order, or its individual lines, as ignored, without ever failing validation. An order
 * is ignored only when its action for having no valid lines is Ignore and no line counts as valid.
 * If the order is kept and IgnoreZeroValue is set, each charge or stock line with a null or zero
 * quantity is flagged instead. Both decision methods are virtual so that subclasses can change the
 * rules.
 */
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Finance.Server.Validation.Order
{
    public class OrderIgnoreValidator : DTOValidatorBase<OrderDTO>
    {
        protected override bool InternalValidate(OrderDTO objectToValidate)
        {
            // The order-level result is computed first, because the lines are examined only for an
            // order that is kept.
            objectToValidate.IsIgnored = CanIgnoreOrder(objectToValidate);

            if (!objectToValidate.IsIgnored && objectToValidate.IgnoreZeroValue)
            {
                foreach (OrderStandardItemDTO itemDTO in objectToValidate.Children)
                {
                    itemDTO.IsIgnored = CanIgnoreLine(itemDTO);
                }
            }

            // Always returns true. The outcome is reported only through the IsIgnored flags.
            return true;
        }

        protected virtual bool CanIgnoreOrder(OrderDTO orderDto)
        {
            bool toIgnore = false;

            // With any other action the order is never ignored. With Ignore and no lines at all,
            // it is ignored.
            if (orderDto.ActionIfNoValidLines == NoValidLinesAction.Ignore)
            {
                toIgnore = true;
                foreach (OrderStandardItemDTO itemDTO in orderDto.Children)
                {
                    // Any subtotal or text line counts as valid and keeps the order. Other lines
                    // keep it only with a quantity above zero. For example, [StockItem quantity 0,
                    // Text] is kept, but [StockItem null, Charge -1] is ignored.
                    if ((itemDTO.LineType != LineType.Subtotal) && (itemDTO.LineType != LineType.Text))
                    {
                        if (!itemDTO.LineQuantity.HasValue)
                        {
                            continue;
                        }
                        if (!(itemDTO.LineQuantity.Value > 0))
                        {
                            continue;
                        }
                    }
                    toIgnore = false;
                    break;
                }
            }

            return toIgnore;
        }

        protected virtual bool CanIgnoreLine(OrderStandardItemDTO orderItemDto)
        {
            if ((orderItemDto.LineType == LineType.Charge) || (orderItemDto.LineType == LineType.StockItem))
            {
                if (orderItemDto.LineQuantity.HasValue)
                {
                    // Only a quantity of exactly zero is ignored here. A negative quantity keeps
                    // the line, unlike the order-level check, which treats negatives as not valid.
                    return orderItemDto.LineQuantity.Value == 0;
                }
                else
                {
                    return true;
                }
            }

            // Line types other than charge and stock item, such as text or subtotal lines, are
            // never ignored individually.
            return false;
        }
    }
}
