/*
 * Points the shared POP delete-line validation at purchase returns by overriding how the Sage
 * object is fetched, so the checks run against a return record.
 */
using Prilelia.Sage200.Finance.Server.POP;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Validation.POP.Order;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting.POP;

namespace Prilelia.Sage200.PurchaseOrder.Server.Returns.Validation
{
    public class PORDeleteLineValidator : POPDeleteLineValidator
    {
        public PORDeleteLineValidator(IValidatorServiceAggregate validatorServiceAggregate, IPurchaseOrderSDAO purchaseOrderSDAO) : base(validatorServiceAggregate, purchaseOrderSDAO)
        {
        }

        public override POPOrderReturn GetSageObject(OrderDTO dto)
        {
            // The return is looked up by the DTO's document number alone; the result goes back as
            // a POPOrderReturn.
            return PurchaseOrderSDAO.FindPurchaseReturn(dto.DocumentNo);
        }
    }
}
