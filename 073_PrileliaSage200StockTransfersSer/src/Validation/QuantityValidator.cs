/*
 * Checks that an untraceable stock item's transfer carries exactly one detail line with a
 * quantity. Any SageAccountingException raised while checking becomes a validation message.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Stock;
using System.Linq.Expressions;
using System.Linq;
using Prilelia.Sage200.Finance.Server.Helper;

namespace Prilelia.Sage200.StockTransfers.Server.Validation
{
    public class QuantityValidator : DTOValidatorBase<StockTransferDTO>
    {
        /// <summary>
        /// Must be set before validation; a null value throws NullReferenceException, which the
        /// catch below does not handle.
        /// </summary>
        public StockItem StockItem { get; set; }

        protected override bool InternalValidate(StockTransferDTO transfer)
        {
            var valid = true;

            try
            {
                if(StockItem.TraceableType != TraceableTypeEnum.None)
                {
                    // validaton is not needed for traceable items.
                    return valid;
                }

                // The available quantity for the source warehouse and bin is fetched here. A
                // SageAccountingException from this call is turned into a message by the catch.
                using (var availableQtyHelper = new AvailableQtyHelper())
                {
                    availableQtyHelper.GetAvailableQuantity(StockItem, transfer.StockLocation.Warehouse,
                        transfer.StockLocation.BinDTO.Bin);
                }

                var details = transfer.StockTransferDetailList;
                // For example, two detail lines give TooManyQuantities, while no lines or one line
                // without a quantity give NoQuantity. The size of the quantity is not checked
                // here.
                if (details.Count > 1)
                {
                    MessageParameters = new[] { transfer.StockCode }.ToList();
                    AddMessage("TooManyQuantities");
                    valid = false;
                }
                else if (details.Count == 0 || !details.First().Quantity.HasValue)
                {
                    AddMessage("NoQuantity");
                    valid = false;
                }

                return valid;
            }
            catch (Sage.Accounting.Exceptions.SageAccountingException sageException)
            {
                // The exception's own text is added as the message, and the transfer fails
                // validation.
                AddMessage(sageException.Message);

                return false;
            }
        }

    }
}
