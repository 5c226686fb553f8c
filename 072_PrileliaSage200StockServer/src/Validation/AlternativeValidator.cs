/*
 * Copies up to five alternative stock codes from a StockDto onto the item's AlternativeItems, slot
 * n going to position n-1, as a validator that can raise warnings. A phantom item with any
 * alternative code raises the AlternativesOnPhantom warning. If the warning is ignored, the DTO
 * codes are blanked and every stored alternative is removed; otherwise validation fails. Other
 * items fill each slot in turn, and a SageAccountingException becomes a Generic message.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting;
using Sage.Accounting.Exceptions;
using StockItem = Sage.Accounting.Stock;

namespace Prilelia.Sage200.Stock.Server.Validation
{
	public class AlternativeValidator : Sage200.Server.Validation.DTOWarningValidator<StockDto>
	{
		private readonly IStockSDAO _stockSDAO;

		public AlternativeValidator(Prilelia.Sage200.Server.Types.IValidatorServiceAggregate validatorServiceAggregate, IStockSDAO stockSDAO) : base(validatorServiceAggregate)
		{
			if (stockSDAO == null)
			{
				throw new System.ArgumentNullException("stockSDAO");
			}

			_stockSDAO = stockSDAO;
		}

		private bool AreAlternatives(StockDto stock)
		{
			return !string.IsNullOrWhiteSpace(stock.Alternative1.AlternativeStockItemCode) || 
			       !string.IsNullOrWhiteSpace(stock.Alternative2.AlternativeStockItemCode) || 
			       !string.IsNullOrWhiteSpace(stock.Alternative3.AlternativeStockItemCode) || 
			       !string.IsNullOrWhiteSpace(stock.Alternative4.AlternativeStockItemCode) ||
			       !string.IsNullOrWhiteSpace(stock.Alternative5.AlternativeStockItemCode);
		}

		protected override bool InternalValidate(StockDto stockDTO)
		{
			bool toReturn = true;

			// The explicit cast expects SageObject to hold a stock item already;
			// ItemExistsValidator is the shown code that assigns it.
			Sage.Accounting.Stock.StockItem stockItem = (Sage.Accounting.Stock.StockItem)stockDTO.SageObject;

			if ((stockItem.BOMItemType == StockItem.BOMItemTypeEnum.Phantom) & AreAlternatives(stockDTO))
			{
				// check warning
				if (!IgnoreWarning(stockDTO, "AlternativesOnPhantom"))
				{
					return false;
				}

				// clear the alternatives as this is a phantom item
				stockDTO.Alternative1.AlternativeStockItemCode = "";
				stockDTO.Alternative2.AlternativeStockItemCode = "";
				stockDTO.Alternative3.AlternativeStockItemCode = "";
				stockDTO.Alternative4.AlternativeStockItemCode = "";
				stockDTO.Alternative5.AlternativeStockItemCode = "";

				// Removed from the collection only, so the stored alternatives go when the item
				// is saved and stay when validation fails or only validates.
				if (stockItem.AlternativeItems.Count > 0)
				{
					stockDTO.IsDirty = true;
				}
				// Removing from the end keeps the remaining indexes valid; with three items it
				// removes positions 2, 1 and then 0.
				for (int i = stockItem.AlternativeItems.Count; i > 0; i--)
				{
					stockItem.AlternativeItems.Remove(stockItem.AlternativeItems[i - 1]);
				}

				return true;

			}
			else
			{
				try
				{
					if (!PopulateAlternatives(stockItem, stockDTO))
					{
						toReturn = false;
					}

					return toReturn;
				}
				catch (SageAccountingException e)
				{
					AddMessage("Generic", e.Message);
					return false;
				}
			}
		}

		/// <summary>
		/// All five slots are processed even after a failure, so each bad slot reports its own
		/// message.
		/// </summary>
		private bool PopulateAlternatives(StockItem.StockItem stockItem, StockDto copyFrom)
		{
			bool toReturn = true;

			if (!PopulateAlternative(stockItem, copyFrom.Alternative1, 1))
			{
				toReturn = false;
			}
			if (!PopulateAlternative(stockItem, copyFrom.Alternative2, 2))
			{
				toReturn = false;
			}
			if (!PopulateAlternative(stockItem, copyFrom.Alternative3, 3))
			{
				toReturn = false;
			}
			if (!PopulateAlternative(stockItem, copyFrom.Alternative4, 4))
			{
				toReturn = false;
			}
			if (!PopulateAlternative(stockItem, copyFrom.Alternative5, 5))
			{
				toReturn = false;
			}

			return toReturn;
		}

		private bool PopulateAlternative(StockItem.StockItem stockItem, AlternativeDto alternative, int index)
		{
			// A blank slot is skipped and leaves any stored alternative at that position as it is.
			if(!string.IsNullOrWhiteSpace(alternative.AlternativeStockItemCode))
			{
				StockItem.AlternativeItem alternativeItem;

				// An existing position is reused, and only the next free position can be added.
				// Slots run in order, so with one stored item, setting both Alternative2 and
				// Alternative3 fills positions 1 and 2, but Alternative3 with Alternative2 blank
				// fails.
				if (stockItem.AlternativeItems.Count >= index)
				{
					alternativeItem = stockItem.AlternativeItems[index - 1];
				}
				else if (stockItem.AlternativeItems.Count + 1 == index)
				{
					alternativeItem = new StockItem.AlternativeItem();
				}
				else
				{
					AddMessage(string.Format("Cannot add new alternative item at this level - {0}:{1}", index, alternative.AlternativeStockItemCode));
					return false;
				}
					
				// The stock lookup runs only when the code differs from the one stored, so
				// unchanged alternatives cost no query.
				if (alternativeItem.StockItemAlternative == null || alternativeItem.StockItemAlternative.Code != alternative.AlternativeStockItemCode)
				{
					StockItem.StockItem potential = _stockSDAO.GetStockItem(alternative.AlternativeStockItemCode);
					if (potential == null)
					{
						AddMessage("InvalidAlternativeCode", new[] { index.ToString(), alternative.AlternativeStockItemCode });
						return false;
					}
					alternativeItem.Item = stockItem;
					alternativeItem.StockItemAlternative = potential;
				}

				if (!string.IsNullOrWhiteSpace(alternative.AlternativePreferred))
				{
                    // Preferred is compared after trimming and upper-casing, so y and Y both mean
                    // true; a blank value leaves the flag unchanged.
                    alternativeItem.Preferred = alternative.AlternativePreferred.Trim().ToUpper() == "Y";
				}

				// Only newly created items are added, since existing ones are already in the
				// collection.
				if (alternativeItem.IsNew)
				{
					stockItem.AlternativeItems.Add(alternativeItem);
				}
			}

			return true;
		}
	}
}
