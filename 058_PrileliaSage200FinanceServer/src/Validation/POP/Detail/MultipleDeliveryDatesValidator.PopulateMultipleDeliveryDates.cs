namespace Prilelia.Sage200.Finance.Server.Validation.POP.Detail
{
    using System.Collections.Generic;

    using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;

    using Sage.Accounting.Exceptions;
    using Sage.Accounting.POP;

    public partial class MultipleDeliveryDatesValidator
    {
        /// <summary>
        /// Writes the requested delivery dates of the DTO onto the line, one slot per entry with a
        /// positive quantity; the quantities must add up to the line quantity.
        /// </summary>
        private bool PopulateMultipleDeliveryDates(POPOrderReturnLine line, PurchaseOrderDetailDTO copyFrom, POPOrderReturn popOrder)
        {
            var runningTotal = 0;
            var index = 0;

            foreach (var deliveryDate in copyFrom.MultipleDeliveryDates)
            {
                // Messages get the 1-based position of the entry.
                MessageParameters = new List<string> { (index + 1).ToString() };

                // An entry with a date and the full line quantity, after earlier entries have been
                // counted, ends the loop before it is counted or written.
                if (runningTotal > 0 && deliveryDate.Quantity == copyFrom.LineQuantity && deliveryDate.DeliveryDate.HasValue && deliveryDate.Quantity.HasValue)
                {
                    break;
                }

                // Entries with both date and quantity blank are skipped.
                if (!deliveryDate.DeliveryDate.HasValue && !deliveryDate.Quantity.HasValue)
                {
                    continue;
                }

                if (deliveryDate.DeliveryDate.HasValue != deliveryDate.Quantity.HasValue)
                {
                    AddMessage("RequestedDateNotBlank");
                    return false;
                }

                // Zero or negative quantities are skipped and do not use up a slot.
                if (deliveryDate.Quantity <= 0)
                {
                    continue;
                }

                runningTotal += deliveryDate.Quantity.Value;
                if (runningTotal > copyFrom.LineQuantity)
                {
                    AddMessage("RequestedDeliveryQuantitiesGreater");
                    return false;
                }

                // Existing delivery dates on the line are reused by position.
                if (line.RequestedDeliveryDates.Count < index + 1)
                {
                    line.RequestedDeliveryDates.AddNew();
                }

                try
                {
                    var requested = line.RequestedDeliveryDates[index];
                    requested.DeliveryDate = deliveryDate.DeliveryDate.Value;
                    requested.Quantity = deliveryDate.Quantity.Value;
                }
                catch (Ex20503Exception)
                {
                }
                catch (DeliveryDateIsEarlierThanOrderDateException)
                {
                    if (!IgnoreWarning(copyFrom, "DateEarlierThanOrderDate"))
                    {
                        return false;
                    }
                }
                finally
                {
                    // The slot advances even when setting the date throws.
                    index++;
                }
            }

            if (copyFrom.MultipleDeliveryDates.Count > 0 && runningTotal < copyFrom.LineQuantity)
            {
                AddMessage("RequestedDeliveryQuantitiesLessThan");
                return false;
            }

            return true;
        }
    }
}
