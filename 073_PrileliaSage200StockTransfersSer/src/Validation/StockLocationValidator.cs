using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.StockTransfers.Server.Validation
{
	/// <summary>
	/// Applies the warehouse and bin checks to the source of the transfer.
	/// </summary>
	public class StockLocationValidator : WarehouseBinValidator
	{
		public StockLocationValidator(IValidatorServiceAggregate validatorServiceAggregate, IWarehouseSDAO warehouseSDAO) : base(validatorServiceAggregate, warehouseSDAO)
		{
		}

		public override string LocationName
		{
			get
			{
				return "Stock Location";
			}
		}

		public override LocationDto GetLocation(StockTransferDTO transfer)
		{
			return transfer.StockLocation;
		}
	}
}
