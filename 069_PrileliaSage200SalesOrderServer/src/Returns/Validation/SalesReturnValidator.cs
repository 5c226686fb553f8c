/*
 * Specialises the shared sales order validator for return DTOs. Existing returns are looked up by
 * document number through the returns data access object. A new return is created as a SOPReturn
 * only when the caller may add returns. The same data access object is passed to the base and kept
 * here for the lookup.
 */
using System;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Order;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.SOP;
using OrderDetailBaseDTO = Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail.OrderDetailBaseDTO;

namespace Prilelia.Sage200.SalesOrder.Server.Returns.Validation
{
    public class SalesReturnValidator : SalesOrderValidatorBase<ReturnDTO>
    {
        private readonly ISalesOrderReturnSDAO _salesOrderReturnSDAO;

        public SalesReturnValidator(IValidatorServiceAggregate validatorServiceAggregate, ISalesOrderReturnSDAO salesOrderReturnSDAO, ICustomerDAO customerDAO,
            IWarehouseSDAO warehouseSDAO, ITaxCodesAndTypesSDAO taxAndTypeCodesSDAO, IItemByExternalId<SOPOrder> salesOrderByExternalId, bool validateConsistentOrderNo)
            : base(validatorServiceAggregate, salesOrderReturnSDAO, customerDAO, warehouseSDAO, taxAndTypeCodesSDAO, salesOrderByExternalId, validateConsistentOrderNo)
        {
            // The base constructor has already received the argument by this point, so the null
            // check guards only the field used by FindExistingItem.
            _salesOrderReturnSDAO = salesOrderReturnSDAO ?? throw new ArgumentNullException(nameof(salesOrderReturnSDAO));
        }

        /// <summary>
        /// The document number is the only key, so two DTOs with the same number resolve to the
        /// same existing return.
        /// </summary>
        protected override SOPOrderReturn FindExistingItem(SalesOrderDTOBase dto)
            => _salesOrderReturnSDAO.FindSalesOrderReturn(dto.DocumentNo);
      

        protected override SOPOrderReturn CreateSOPObject(ReturnDTO dto)
        {
            // The access check runs before construction, so a denied caller never gets a Sage
            // object.
            if (!ModuleAccessCheck.CanAdd())
                throw new Sage200AccessException("Cannot create sales returns.");
            return new SOPReturn();
        }
    }
}
