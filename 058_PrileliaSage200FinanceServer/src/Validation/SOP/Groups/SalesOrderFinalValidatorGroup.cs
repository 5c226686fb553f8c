/*
 * Wraps one confirm validator as a validator group. The constructor requires the validator, and
 * Validators exposes it in a one-item list that is built lazily and then kept.
 */
using System;
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server.Validation;
using Prilelia.DTO.Base.Interfaces;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Groups
{
    public class SalesOrderFinalValidatorGroup : S200DTOValidatorGroup,
        IReset
    {
        private readonly IDTOValidator _salesOrderConfirmValidator;
        private List<IDTOValidator> _validators;
          
        public SalesOrderFinalValidatorGroup(IDTOValidator salesOrderConfirmValidator)
        {
            // A null validator fails at construction, so the list built below never holds a null
            // entry.
            _salesOrderConfirmValidator = salesOrderConfirmValidator ?? throw new ArgumentNullException("salesOrderConfirmValidator");
        }


        protected override List<IDTOValidator> Validators
        {
            get
            {
                // The list is built on first read and kept, and the empty Reset does not clear it.
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>
                                      {
                                          _salesOrderConfirmValidator    //Has to be last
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
