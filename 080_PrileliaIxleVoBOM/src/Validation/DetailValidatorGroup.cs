/*
 * Supplies the detail-level validators, component checks first and formula checks second, as the
 * Validators list of the DTOValidatorGroup base.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.IxleVo.Finance.Types.BOM;
using Prilelia.DTO.Base;

namespace Prilelia.IxleVo.BOM.Validation
{
    public class DetailValidatorGroup : DTOValidatorGroup
    {
        private List<IDTOValidator> _validators;

        public IDTOValidator ComponentValidator
        {
            get;
            set;
        }

        public IDTOValidator FormulaValidator
        {
            get;
            set;
        }

        protected override List<IDTOValidator> Validators
        {
            get
            {
                // _validators is private and never assigned in this class, so a fresh list is
                // built from the current properties on every read.
                return _validators ?? new List<IDTOValidator>()
                {
                    ComponentValidator,
                    FormulaValidator
                };
            }
        }
    }
}
