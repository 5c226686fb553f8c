using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Finance.Server.Validation.Order
{
    /// <summary>
    /// Class for validation to check the line type and set it accordingly.
    /// </summary>
    public class LineTypeSetterValidator : DTOValidatorBase<OrderDTO>
    {
        /// <summary>
        /// Stock service data access object interface.
        /// </summary>
        private readonly IStockSDAO _stockSDAO;

        /// <summary>
        /// Default constructor.
        /// </summary>
        /// <param name="stockSDAO">Stock service data access object interface.</param>
        public LineTypeSetterValidator(IStockSDAO stockSDAO)
        {
            _stockSDAO = stockSDAO ?? throw new System.ArgumentNullException(nameof(stockSDAO));
        }

        /// <summary>
        /// The inner validation method that is called when Validate is called.
        /// </summary>
        /// <param name="objectToValidate">Object to be validated.</param>
        /// <returns>True if the object is valid, false otherwise.</returns>
        protected override bool InternalValidate(OrderDTO objectToValidate)
        {
            SetLineType(objectToValidate);
            return true;
        }

        /// <summary>
        /// Method to check the line's line type and set it accordingly.
        /// NOTE: For free text, currently types "A" and "N" are supported only.
        /// </summary>
        /// <param name="orderDto">Order dto instance.</param>
        private void SetLineType(OrderDTO orderDto)
        {
            if (orderDto == null)
            {
                return;
            }

            // Every child must be an OrderStandardItemDTO, or the cast throws.
            for (int i = 0; i <= (orderDto.Children.Count - 1); i++)
            {
                OrderStandardItemDTO lineObj = (OrderStandardItemDTO)orderDto.Children[i];

                //check if Additional Charge is to be set
                //i.e Item code is not empty and there is no stock item or warehouse is empty
                if (!string.IsNullOrWhiteSpace(lineObj.Code))
                {
                    // An existing stock item or any warehouse makes the line Normal; a code with
                    // neither becomes an additional charge.
                    if (_stockSDAO.GetStockItem(lineObj.Code) != null || !string.IsNullOrWhiteSpace(lineObj.Warehouse))
                    {
                        //set line type as normal
                        lineObj.LineType = LineType.Normal;
                    }
                    else
                    {
                        //set line type as additional charge
                        lineObj.LineType = LineType.AdditionalCharge;
                    }
                }
                //check if Non standard type is to be set i.e Quantity is not null
                else if (lineObj.LineQuantity.HasValue)
                {
                    // A line with no code but a quantity is a non-stock item, even when a
                    // description is present.
                    lineObj.LineType = LineType.NonStockItem;
                }
                //check if Comment text is to be set i.e Item description is not empty
                else if (!string.IsNullOrWhiteSpace(lineObj.ItemDescription))
                {
                    lineObj.LineType = LineType.CommentText;
                }
                else
                {
                    //this is a no op line and will be ignored
                    lineObj.IsIgnored = true;
                }
            }
        }
    }
}
