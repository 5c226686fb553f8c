/*
 * Applies the warehouse and bin checks to the transfer's destination, supplying TransferredTo as
 * the location and "Transferred To" as the label placed first in the message parameters.
 */
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.StockTransfers.Server.Validation
{
	public class TransferredToValidator : WarehouseBinValidator
	{
		public TransferredToValidator(IValidatorServiceAggregate validatorServiceAggregate, IWarehouseSDAO warehouseSDAO) : base(validatorServiceAggregate, warehouseSDAO)
		{
		}

		public override string LocationName
		{
			get
			{
				return "Transferred To";
			}
		}

		public override LocationDto GetLocation(StockTransferDTO transfer)
		{
			return transfer.TransferredTo;
		}
	}
}
