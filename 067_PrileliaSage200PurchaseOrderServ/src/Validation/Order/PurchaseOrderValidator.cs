/*
 * Purchase order validator that finds an existing order through an external ID lookup helper and
 * decides whether a match may be overwritten.
 */
namespace Prilelia.Sage200.PurchaseOrder.Server.Validation.Order
{
    using System;
    using Prilelia.DTO.Base;
    using Prilelia.Sage200.Finance.Server.POP;
    using Prilelia.Sage200.Finance.Server.PurchaseLedger;
    using Prilelia.Sage200.Finance.Server.Stock;
    using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
    using Prilelia.Sage200.Finance.Server.Validation.POP.Order;
    using Prilelia.Sage200.Server.Types;
    using Sage.Accounting.POP;

    public class PurchaseOrderValidator : PurchaseOrderValidatorBase<PurchaseOrderDTO>
    {
        /// <summary>
        /// Kept for FindByExternalId and also handed to the base constructor.
        /// </summary>
        private PurchaseOrderByExternalId _purchaseOrderByExternalId;

        public PurchaseOrderValidator(IValidatorServiceAggregate validatorServiceAggregate, IPurchaseOrderSDAO purchaseOrderSDAO, ISupplierDAO supplierDAO, IWarehouseSDAO warehouseSDAO, PurchaseOrderByExternalId purchaseOrderByExternalId) : base(validatorServiceAggregate, purchaseOrderSDAO, supplierDAO, warehouseSDAO, purchaseOrderByExternalId)
        {
            // Rejected here because FindByExternalId uses the helper without a check.
            if (purchaseOrderByExternalId == null)
                throw new ArgumentNullException("purchaseOrderByExternalId");
            this._purchaseOrderByExternalId = purchaseOrderByExternalId;
        }

        protected override Finance.Server.ExternalIdResult<POPOrderReturn> FindByExternalId(BusinessDTO dto)
        {
            // The flag stays set on the helper after the call.
            this._purchaseOrderByExternalId.ValidationRequired = true;
            return this._purchaseOrderByExternalId.GetExistingItem(dto);
        }

        protected override bool OverwriteAllowed(PurchaseOrderDTOBase dto)
        {
            // With no external ID field name, for example null or "  ", overwriting is always
            // allowed and CanOverWrite is ignored; otherwise CanOverWrite decides.
            if (string.IsNullOrWhiteSpace(dto.ExternalIDFieldName))
                return true;
            return dto.CanOverWrite;
        }
    }
}
