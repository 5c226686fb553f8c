/*
 * Runs as a warning-style validator on a sales order, but instead of checking anything it asks the
 * SOP DAO to delete the order's item lines and then always passes. GetSageObject exposes the DAO
 * lookup of the matching Sage order or return.
 */
using System;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Order
{
    public class SOPDeleteLineValidator : DTOWarningValidator<SalesOrderDTOBase>
    {
        protected readonly ISOPDAOBase SOPBaseDAO;


        public SOPDeleteLineValidator(
            IValidatorServiceAggregate validatorServiceAggregate,
            ISOPDAOBase sopDAOBase
        ) : base(validatorServiceAggregate)
        {
            SOPBaseDAO = sopDAOBase ?? throw new ArgumentNullException("sopDAOBase");
        }

        public SOPOrderReturn GetSageObject(SalesOrderDTOBase dto)
        {
            return SOPBaseDAO.FindSageObject(dto);
        }

        protected override bool InternalValidate(SalesOrderDTOBase objectToValidate)
        {

            // The lines are removed as a side effect of running validation, so they are deleted
            // whenever this validator runs.
            SOPBaseDAO.DeleteItemLines(objectToValidate);


            return true;

        }
    }
}
