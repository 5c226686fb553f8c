/*
 * Groups the three trader validator stages supplied by a subclass, in the order required,
 * not-on-hold, then final. The list is built on the first read and cached, so each abstract
 * property is read only once per instance.
 */
using Prilelia.Sage200.Server.Validation;
using Prilelia.API.Common.Validation;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Sage200.Finance.Server.Validation.Trader
{
    public abstract class TraderValidatorGroup : S200DTOValidatorGroup
    {       
        public abstract IDTOValidator TraderNotOnHoldGroup { get; }
        
        public abstract IDTOValidator RequiredValidatorGroup { get; }
       
        public abstract IDTOValidator TraderFinalValidatorGroup { get; }

        private List<IDTOValidator> _validators;
        protected override List<IDTOValidator> Validators
        {


            get
            {
                if (_validators == null)
                {
                    _validators = new[] { RequiredValidatorGroup, TraderNotOnHoldGroup, TraderFinalValidatorGroup }.ToList();
                }

                return _validators;
            }
        }


    }
}
