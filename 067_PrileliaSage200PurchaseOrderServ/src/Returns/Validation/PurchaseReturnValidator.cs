/*
 * Adapts the shared purchase-order validator to returns. Existing documents are loaded through the
 * return DAO. New documents start as a blank POPReturn, but only once add permission is confirmed.
 */
namespace Prilelia.Sage200.PurchaseOrder.Server.Returns.Validation
{
    using System;
    using Prilelia.Sage200.Finance.Server.POP;
    using Prilelia.Sage200.Finance.Server.PurchaseLedger;
    using Prilelia.Sage200.Finance.Server.Stock;
    using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
    using Prilelia.Sage200.Finance.Server.Validation.POP.Order;
    using Prilelia.Sage200.Server.Types;
    using Sage.Accounting.POP;

    public class PurchaseReturnValidator : PurchaseOrderValidatorBase<POReturnDTO>
    {
        private IPurchaseOrderReturnSDAO _purchaseOrderReturnSDAO;

        public PurchaseReturnValidator(IValidatorServiceAggregate validatorServiceAggregate, IPurchaseOrderSDAO purchaseOrderSDAO,
            ISupplierDAO supplierDAO, IWarehouseSDAO warehouseSDAO, IPurchaseOrderReturnSDAO purchaseOrderReturnSDAO)
            : base(validatorServiceAggregate, purchaseOrderSDAO, supplierDAO, warehouseSDAO, null)
        {
            if (purchaseOrderReturnSDAO == null) throw new ArgumentNullException("purchaseOrderReturnSDAO");
            this._purchaseOrderReturnSDAO = purchaseOrderReturnSDAO;
        }

        /// <summary>
        /// Supplies the existing return to the base validation, looked up by document number.
        /// </summary>
        protected override POPOrderReturn FindExistingItem(string documentNo)
        {
            return this._purchaseOrderReturnSDAO.FindPurchaseOrderReturn(documentNo);
        }

        /// <summary>
        /// Throws Sage200AccessException when add rights are missing, so no POPReturn is built for
        /// that user. The dto argument is not read.
        /// </summary>
        protected override POPOrderReturn CreatePOPObject(PurchaseOrderDTOBase dto)
        {

            if (!this.ModuleAccessCheck.CanAdd())
                throw new Sage200AccessException("You cannot create purchase returns.");

            return new POPReturn();
        }
    }
}
