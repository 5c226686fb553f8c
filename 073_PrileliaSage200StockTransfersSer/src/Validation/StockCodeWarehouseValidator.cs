/*
 * Base for validators that confirm the transfer's stock item is held in a given warehouse and bin,
 * with subclasses choosing the location through GetLocation. StockItem must be assigned before
 * validation because it is passed to the warehouse lookup. On success, the matching bin is left in
 * BinItem.
 */
using Prilelia.API.Common;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Exceptions;
using Sage.Accounting.PersistentObjects.Exceptions;
using Sage.Accounting.Stock;
using Sage.ObjectStore;
using System;
using System.Linq;

namespace Prilelia.Sage200.StockTransfers.Server.Validation
{
	public abstract class StockCodeWarehouseValidator : DTOValidatorBase<StockTransferDTO>
	{
		#region Properties
		public StockItem StockItem { get; set; }

		public BinItem BinItem { get; set; }

		public IWarehouseSDAO WarehouseSDAO { get; set; }
		#endregion

		public StockCodeWarehouseValidator(IWarehouseSDAO WarehouseSDAO)
		{
			this.WarehouseSDAO = WarehouseSDAO;
		}

		public abstract LocationDto GetLocation(StockTransferDTO transfer);

		protected override bool InternalValidate(StockTransferDTO transfer)
		{
			bool result = true;
			string code = transfer.StockCode;
			LocationDto location = GetLocation(transfer);
			// Runs outside the try, so a null location or BinDTO throws instead of adding a
			// message. Code, warehouse and bin are the parameters for either failure message.
			MessageParameters = new[] { transfer.StockCode, location.Warehouse, location.BinDTO.Bin }.ToList();
			try
			{
				WarehouseItem warehouseItem = WarehouseSDAO.FindWarehouseByStockItem(location.Warehouse, StockItem);
				if (warehouseItem == null)
				{
					// Stock item does not exist in the warehouse.															
					AddMessage("InvalidWarehouseForStockItem");
					result = false;
					return result;
				}
				// Null and empty bin names compare equal, so a DTO with no bin matches a bin with
				// no name.
				var bins = warehouseItem.Bins.Cast<BinItem>().Where(bi => (bi.BinName ?? "") == (location.BinDTO.Bin ?? ""));
				if (bins.Count() == 0)
				{
					// Bin for the stock item does not exist in the warehouse.
					AddMessage("InvalidBinForStockItem");
					result = false;
					return result;
				}
				// When several bins match, the first is kept.
				BinItem = bins.ElementAtOrDefault(0);
				return result;
			}
			catch (SageAccountingException e)
			{
				AddMessage(e.Message);
				return false;
			}
		}
	}
}
