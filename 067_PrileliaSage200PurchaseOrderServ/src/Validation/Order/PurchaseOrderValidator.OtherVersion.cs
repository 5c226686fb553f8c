/*
 * Internal purchase order validator over PurchaseOrderValidatorBase that adds a
 * requested-date-not-blank rule at construction and answers false to the base's
 * RequestedDateNotBlank hook.
 */
using Prilelia.DTO.Base;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.Finance.Server.Validation.POP.Order;

namespace Prilelia.Sage200.PurchaseOrder.Server.Validation.Order
{
    /// <summary>
    /// Concrete purchase order validator
    /// </summary>
    internal class PurchaseOrderValidator : PurchaseOrderValidatorBase<PurchaseOrderDTO>
    {
        public PurchaseOrderValidator(Prilelia.Sage200.Finance.Server.ITaxCodesAndTypesSDAO taxCodesDAO, Prilelia.Sage200.Finance.Server.IDepartmentSDAO departmentSDAO, Prilelia.Sage200.Finance.Server.Stock.IStockSDAO stockSDAO, UpdateCycle updateCycle) 
            : base(taxCodesDAO, departmentSDAO, stockSDAO, updateCycle)
        {
            // Added once per instance, as a general validator, to the order validators group.
            AddValidatorTo(OrderValidatorsGroup, new PurchaseOrderRequestedDateNotBlankValidator(ValidatorType.GeneralValidator));
        }

        protected override bool RequestedDateNotBlank()
        {
            // Constant, whatever the order.
            return false;
        }
    }
}
