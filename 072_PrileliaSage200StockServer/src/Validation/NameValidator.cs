/*
 * Requires a non-blank name for new items, rejects an empty or whitespace-only name for any item,
 * and copies a non-null name onto the stock item; a null name on an existing item leaves the name
 * unchanged.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.Stock.Server.Validation
{
	public class NameValidator : DTOValidatorBase<StockDto>
	{
		protected override bool InternalValidate(StockDto stockDTO)
		{
			var stockItem = (StockItem)stockDTO.SageObject;

			// check the name
			if ((string.IsNullOrWhiteSpace(stockDTO.Name) && stockItem.IsNew) || (stockDTO.Name != null && string.IsNullOrEmpty(stockDTO.Name.Trim())))
			{
				AddMessage("StockValidator.BlankNameException");
				return false;
			}

			// set the name
			if (stockDTO.Name != null)
			{
				if (stockItem.Name != stockDTO.Name)
				{
					stockItem.Name = stockDTO.Name;
				}
			}

			return true;
		}
	}
}
