/*
 * Builds a Sage location movement transfer from a transfer DTO, optionally onto an existing one.
 * It also lists transfer details by stock, warehouse and bin, and saves transfers.
 */
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.StockTransfer;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.Finance.Server.StockTransfer
{
	public interface IStockTransferDAO : ISageBaseDAO
	{
		/// <summary>
		/// Both suppression flags default to false, so a call that omits them passes false for
		/// each.
		/// </summary>
		LocationMovementTransfer BuildSageObject(StockTransferDTO transfer, LocationMovementTransfer existing = null,
			bool surpressStockLevelBelowZeroException = false, bool surpressErrors = false);

		List<StockTransferDetailDTO> GetDetails(string stockCode, string warehouse, string bin);

		void SaveStockTransfers(StockTransferBaseDTO dtos);
	}
}
