/*
 * Checks that a stock transfer names a stock code that exists in Sage, looking it up with a Code
 * filter and keeping the found item in StockItem. Each failure adds one message and returns false.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Stock;
using Sage.ObjectStore;
using System;
using System.Linq;

namespace Prilelia.Sage200.StockTransfers.Server.Validation
{
	public class StockCodeValidator : Sage200.Server.Validation.DTOWarningValidator<StockTransferDTO>
	{
		#region Constructors
		public StockCodeValidator(IValidatorServiceAggregate validatorServiceAggregate) : base(validatorServiceAggregate)
		{
		}

		public StockItem StockItem { get; set; }
		#endregion

		protected override bool InternalValidate(StockTransferDTO transfer)
		{
			bool result = true;
			string code = transfer.StockCode;
			try
			{
				if (String.IsNullOrWhiteSpace(code))
				{
					// User has not provided stock code.
					AddMessage("StockCodeRequired");
					result = false;
					return result;
				}
				// Set before the lookup so the InvalidStockCode message receives the code as its
				// parameter.
				MessageParameters = new[] { code }.ToList();
				StockItem stockItem = GetStockItem(code);
				if (stockItem == null)
				{
					// The provided code does not exist.
					AddMessage("InvalidStockCode");
					result = false;
					return result;
				}
				StockItem = stockItem;
				// IsSaved and StockItem are set only when the item is found.
				transfer.IsSaved = true;
				return result;
			}
			catch (SageAccountingException e)
			{
				AddMessage(e.Message);
				return false;
			}
		}

		/// <summary>
		/// Returns null when no stock item matches; if several match, the first is returned.
		/// </summary>
		public StockItem GetStockItem(String code)
		{
			var stockItems = new StockItems();
			stockItems.Query.Filters.Add(new Filter("Code", code));
			if (stockItems.IsEmpty)
			{
				return null;
			}
			return stockItems.First;
		}
	}
}
