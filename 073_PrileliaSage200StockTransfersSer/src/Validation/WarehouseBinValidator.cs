/*
 * Base for validators that check one location of a stock transfer: the warehouse must be given and
 * found through the DAO, and a bin name must be given. Subclasses supply the location and a
 * display label, and the label leads the message parameters.
 */
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Stock;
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
	public abstract class WarehouseBinValidator : Sage200.Server.Validation.DTOWarningValidator<StockTransferDTO>
	{
		#region Declarations
		private IWarehouseSDAO _warehouseSDAO;
		#endregion

		#region Properties
		public abstract LocationDto GetLocation(StockTransferDTO transfer);

		public abstract String LocationName { get; }
		#endregion

		#region Contructors
		protected WarehouseBinValidator(IValidatorServiceAggregate validatorServiceAggregate, IWarehouseSDAO warehouseSDAO) : base(validatorServiceAggregate)
		{
			this._warehouseSDAO = warehouseSDAO;
		}
		#endregion

		protected override bool InternalValidate(StockTransferDTO transfer)
		{
			bool result = true;
			LocationDto location = GetLocation(transfer);
			// Dereferenced before the try, so a null location or BinDTO throws rather than
			// producing a message.
			MessageParameters = new[] { LocationName, location.Warehouse, location.BinDTO.Bin }.ToList();
			try
			{
				if (String.IsNullOrWhiteSpace(location.Warehouse))
				{
					// User has not provided warehouse.
					AddMessage("WarehouseRequired");
					result = false;
				}
				else if (_warehouseSDAO.FindWarehouse(location.Warehouse, CacheManager) == null)
				{
					// User has not provided valid warehouse
					AddMessage("InvalidWarehouse");
					result = false;
				}
				// The bin check runs whatever the warehouse outcome, so one call can add both a
				// warehouse message and BinRequired. Only the presence of a bin name is checked
				// here, not whether the bin exists.
				if (String.IsNullOrWhiteSpace(location.BinDTO.Bin))
				{
					// User has not provided a valid bin
					AddMessage("BinRequired");
					result = false;
				}
				return result;
			}
			catch (SageAccountingException e)
			{
				AddMessage(e.Message);
				return false;
			}
			catch (Exception)
			{
				// Exceptions that are not Sage accounting errors propagate unchanged.
				throw;
			}
		}

		/// <summary>
		/// Queries warehouses filtered on Name and returns true when at least one matches.
		/// InternalValidate does not call it and uses the DAO lookup instead.
		/// </summary>
		public Boolean WarehouseExists(String name)
		{
			var warehouses = new Warehouses();
			warehouses.Query.Filters.Add(new Filter("Name", name));
			return !warehouses.IsEmpty;
		}
	}
}
