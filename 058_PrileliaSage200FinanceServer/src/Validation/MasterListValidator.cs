using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Validation
{
    /// <summary>
    /// Validates every item of a master list with the single item group and counts the failures.
    /// </summary>
    public class MasterListValidator : DTOValidatorGroup
    {
        private IDTOValidatorGroup _singleItemValidatorGroup;

        public int InvalidCount {get; private set;}

        protected override List<IDTOValidator> Validators
        {
            get { return null; } // not needed
        }

        public MasterListValidator(IDTOValidatorGroup singleItemValidatorGroup) 
        {
            Ensure.IsNotNull("singleItemValidatorGroup", singleItemValidatorGroup);
            _singleItemValidatorGroup = singleItemValidatorGroup;
        }

        protected override bool InternalValidate(BusinessDTO businessDTO)
        {
            var list = businessDTO as MasterBaseDTO;
            if (list == null)
            {
                throw new System.Exception("Attempt to use MasterListValidation for a DTO not of type MasterBaseDTO");
            }

            // In fast mode the item group stops at its first failure, because only the pass or
            // fail result is needed here.
            _singleItemValidatorGroup.FastValidate = this.FastValidate; //Pass on 'fast validate', because we don't need all exceptions to be added to returned DTO

            this.InvalidCount = 0;
            bool singleItemValidatorGroupValid = true;

            foreach (var item in list.Items)
            {
                bool valid = _singleItemValidatorGroup.Validate(item);

                if (!valid)
                {
                    item.IsValid = false;
                    this.InvalidCount++;

                    if (!list.SavedValidatedImmediately && this.FastValidate) //Quit early if saving fast and fails one
                    {
                        return false;
                    }

                    if (_singleItemValidatorGroup.CriticalValidatorFailed)
                    {
                        singleItemValidatorGroupValid = false;
                    }
                }
            }

            // When items are saved as they are validated, the list passes if at least one item
            // passed; an empty list therefore fails.
            if (list.SavedValidatedImmediately)       //If this is true, it doesn't matter if all passed, or at least one failed
            {
                return list.Items.Count() > this.InvalidCount;
            }
            else                                // If not set, it's not valid if any have failed, regardless of whether this was fast or not
            {
                // Otherwise only failures with a critical validator failing make the list invalid.
                return singleItemValidatorGroupValid;
            }
        }
    }
}
