/*
 * Adapts the shared sales order validator to quotations: matching by external id is turned off,
 * payment population is skipped and treated as a success, and a new SOPQuote is created only when
 * the user holds the add right.
 */
using Prilelia.API.Types;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Order;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server.Validation;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.SalesOrder.Server.Quotation.Validation
{
    public class SalesQuotationValidator : SalesOrderValidator<QuotationDTO>
    {
        /// <summary>
        /// Every dependency, including the validateConsistentOrderNo flag, is passed unchanged to
        /// the base validator.
        /// </summary>
        public SalesQuotationValidator(IValidatorServiceAggregate validatorServiceAggregate, ISOPDAOBase sopdaoBase, ICustomerDAO customerDAO, IWarehouseSDAO warehouseSDAO, ITaxCodesAndTypesSDAO staxAndTypeCodesSDAO, IItemByExternalId<SOPOrder> salesOrderByExternalId, bool validateConsistentOrderNo)
            : base(validatorServiceAggregate, sopdaoBase, customerDAO, warehouseSDAO, staxAndTypeCodesSDAO, salesOrderByExternalId, validateConsistentOrderNo)
        {
        }

        protected override ExternalIdResult<SOPOrder> FindByExternalId(QuotationDTO objectToValidate)
        {
            // A null result means the base finds no existing document by external id for a
            // quotation.
            return null;
        }

        protected override bool PopulatePayment(SalesOrderDTOBase salesOrderDto, Sage.Accounting.SOP.SOPOrderReturn sopOrder)
        {
            // Returning true reports success without copying any payment data onto the quotation.
            return true;
        }

        protected override Sage.Accounting.SOP.SOPOrderReturn CreateSOPObject(QuotationDTO dto)
        {
            // The right is checked before the object is built, so a user without add rights gets
            // Sage200AccessException instead of an empty quotation.
            if (!ModuleAccessCheck.CanAdd())
            {
                throw new Sage200AccessException("You cannot create sales quotations.");
            }
            return new Sage.Accounting.SOP.SOPQuote();
        }
    }
}
