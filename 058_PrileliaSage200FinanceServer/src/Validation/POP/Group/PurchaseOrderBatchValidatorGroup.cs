/*
 * Supplies a validator group whose validator list holds just the purchase order validator that
 * each subclass provides, building that list on first access and reusing it on later calls.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Enums;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Finance.Server.Validation.POP.Group
{
    public abstract class PurchaseOrderBatchValidatorGroup : S200DTOValidatorGroup
    {
        private List<IDTOValidator> _validators;

        public abstract IDTOValidator PurchaseOrderValidator { get; }

        protected override  List<IDTOValidator>Validators => _validators ?? (_validators = new List<IDTOValidator> 
        {
            PurchaseOrderValidator
        });
    }
}
