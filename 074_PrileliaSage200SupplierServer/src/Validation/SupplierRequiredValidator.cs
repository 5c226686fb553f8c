/*
 * Binds the shared required-field validation to suppliers. It tells the base how to create a new
 * supplier, how to find one by account reference through the supplier DAO, and how to find or save
 * one by external id. The external-id helper is set to ValidationRequired before each of those
 * calls. Overwriting is allowed whenever no external-id field is named; otherwise it follows the
 * DTO's CanOverWrite.
 */
using System;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.Validation.Trader;
using Prilelia.Sage200.Server.Types.Interfaces;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.TradeLedger;

namespace Prilelia.Sage200.Supplier.Server.Validation
{
	public class SupplierRequiredValidator : RequiredValidator<SupplierDTO>
	{
		private readonly ISupplierDAO _supplierDAO;
		private readonly IItemByExternalId<Trader> _supplierByExternalId;

		public SupplierRequiredValidator(
			ISageVersionProvider sageVersionProvider, 
			ITraderModuleAccessCheck traderModuleAccessCheck, 
			ICurrencySDAO currencySDAO,
			ISupplierDAO supplierServerDAO,
			IItemByExternalId<Trader> supplierByExternalId) : base(sageVersionProvider, traderModuleAccessCheck, currencySDAO)
		{
			// Both dependencies are required, and null throws at construction.
			_supplierDAO = supplierServerDAO ?? throw new ArgumentNullException(nameof(supplierServerDAO));
			_supplierByExternalId = supplierByExternalId ?? throw new ArgumentNullException(nameof(supplierByExternalId));
		}

		protected override Trader CreateNewTrader()
		{
			return SupplierFactory.Factory.CreateNew();
		}

		protected override Trader FindTrader(string accountReference)
		{
			return _supplierDAO.FindSupplier(accountReference);
		}

		protected override ExternalIdResult<Trader> FindByExternalId(Prilelia.DTO.Base.BusinessDTO dto)
		{
			_supplierByExternalId.ValidationRequired = true;
			return _supplierByExternalId.GetExistingItem(dto);
		}

		protected override bool SaveByExternalId(ExternalIdResult<Trader> dto)
		{
			_supplierByExternalId.ValidationRequired = true;
			return _supplierByExternalId.SaveExternalId(dto);
		}


		protected override bool OverwriteAllowed(SupplierDTO dto)
		{
			if (string.IsNullOrWhiteSpace(dto.ExternalIDFieldName))
			{
				return true;
			}

			return dto.CanOverWrite;
		}
	}
}
