/*
 * Supplies the batch group's sales order validator from a field and hands the default warehouse
 * validator to the base class. The setter can swap the validator, but the base class builds its
 * Validators list once and keeps it. A swap after that first read does not reach the list.
 */
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Validation.Order;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Order;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Groups
{
    public class SalesOrderBatchValidatorGroup : SalesOrderBatchValidatorGroupBase
    {
        private IDTOValidator _salesOrderValidator;

        public SalesOrderBatchValidatorGroup(IDTOValidator salesOrderValidator,
                                       IDTOValidator defaultWarehouseValidator)
            : base(defaultWarehouseValidator)
        {
            _salesOrderValidator = salesOrderValidator;
        }

        /// <summary>
        /// Set async sales order validator
        /// </summary>
        public override IDTOValidator SalesOrderValidator
        {
            get { return _salesOrderValidator; }
            set { _salesOrderValidator = value; }
        }
    }
}
