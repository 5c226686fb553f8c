/*
 * Runs two validators as one group in a fixed order: the subclass's SalesOrderValidator first,
 * then the default warehouse validator. Validators builds its list on first access and keeps it,
 * so SalesOrderValidator is read only once per instance.
 */
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Validation.Order;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Order;
using Prilelia.Sage200.Server.Validation;
using System.Collections.Generic;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Groups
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

        /// <summary>
        /// Collection of validators that build up the validator group.
        /// </summary>
        protected override List<IDTOValidator> Validators
        {
            get
            {
                // The SalesOrderValidator value read at this point is the one the list keeps.
                // Later changes to the property are not picked up.
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>
                            {
                                SalesOrderValidator,         //Has to be 1st
                                _defaultWarehouseValidator,   //Has to be second
                            };
                }
                return _validators;
            }
        }

        /// <summary>
        /// Reset is empty, so the cached validator list survives a reset.
        /// </summary>
        public void Reset()
        {
        }
    }
}
