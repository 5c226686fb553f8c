/*
 * Groups the validators run for a sales order batch: the order validator supplied by a subclass,
 * then the warehouse validator passed to the constructor. The list is built on first access and
 * cached after that.
 */
using System.Collections.Generic;
using Prilelia.Sage200.Server.Extension;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server.Validation;
using Prilelia.DTO.Base.Interfaces;

namespace Prilelia.Sage200.SalesOrder.Server.Validation.Groups
{
    public abstract class SalesOrderBatchValidatorGroupBase : S200DTOValidatorGroup, IReset
    {
        private IDTOValidator _defaultWarehouseValidator;
        private List<IDTOValidator> _validators;

        public SalesOrderBatchValidatorGroupBase(IDTOValidator defaultWarehouseValidator)
        {
            _defaultWarehouseValidator = defaultWarehouseValidator;
        }

        public abstract IDTOValidator SalesOrderValidator { get; set; }

        protected override List<IDTOValidator> Validators
        {
            get
            {
                // SalesOrderValidator is read only when the list is first built, so assigning it
                // after Validators has been read does not change the cached list.
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>()
                    {
                        SalesOrderValidator,
                        _defaultWarehouseValidator
                    };
                }
                return _validators;
            }
        }

        public void Reset()
        {
        }
    }
}
