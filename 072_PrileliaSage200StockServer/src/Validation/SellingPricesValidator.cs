/*
 * Runs an injected validator over each selling price of a stock DTO, returning true for a null or
 * empty list.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Stock.Server.Validation
{
	public class SellingPricesValidator : StockBaseValidator
	{
		private readonly IDTOValidator _sellingPriceValidator;

		public SellingPricesValidator(IValidatorServiceAggregate validatorServiceAggregate, StockServerDAO stockServerDAO, IDTOValidator sellingPriceValidator, IStockSystemValuesProvider stockSystemValuesProvider)
			: base(validatorServiceAggregate, stockServerDAO, stockSystemValuesProvider)
		{
			_sellingPriceValidator = sellingPriceValidator;
		}

		protected override bool InternalValidate(StockDto stock)
		{
            // now validate the selling price, and set the stock item in the SP first
            if (stock.SellingPrice != null && stock.SellingPrice.Count > 0)
            {
                foreach (SellingPriceDTO sellingPrice in stock.SellingPrice)
                {
                    // Each price gets a reference to its parent stock DTO before it is validated.
                    sellingPrice.Stock = stock;

                    if (!_sellingPriceValidator.Validate(sellingPrice))
                    {
                        // Validation stops at the first failing price, so later prices are not
                        // checked.
                        return false;
                    }
                }
            }

            return true;
		}
	}
}
