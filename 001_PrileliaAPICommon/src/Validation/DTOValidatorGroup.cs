using Prilelia.API.Common;
using Prilelia.DTO.Base;
using System.Collections.Generic;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Enums;
using Prilelia.DTO.Base.Interfaces;

namespace Prilelia.API.Common.Validation
{
    /// <summary>
    /// Abstract class that allows rules to be grouped together for easy validation
    /// </summary>
    public abstract class DTOValidatorGroup : ValidatorBase, IDTOValidatorGroup
    {
        /// <summary>
        /// A list containing the validators to run
        /// </summary>
        protected List<IDTOValidator> ListBeingRun;

        /// <summary>
        /// Abstract method that must be overridden to add the validators that will be
        /// run to the Validators property
        /// </summary>
        protected abstract List<IDTOValidator> Validators { get; }

        /// <summary>
        /// The constructor that initialises FastValidate to be true.
        /// </summary>
        protected DTOValidatorGroup()
        {
            // Setting ValidationMode later recomputes FastValidate.
            FastValidate = true;
        }

        /// <summary>
        /// Validates the specified object to validate.
        /// </summary>
        /// <param name="objectToValidate">The object to validate.</param>
        /// <returns></returns>
        public bool Validate(BusinessDTO objectToValidate)
        {
            return InternalValidate(objectToValidate);
        }

        /// <summary>
        /// Gets or sets a value indicating whether [validate dirty only].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [validate dirty only]; otherwise, <c>false</c>.
        /// </value>
        public bool ValidateDirtyOnly { get; set; }

        /// <summary>
        /// The internal method actually running the validators   
        /// </summary>
        /// <param name="validatorsList">The List of validators to run.</param>
        /// <param name="objectToValidate">The object to validate.</param>
        /// <returns></returns>
        protected virtual bool RunValidationGroup(List<IDTOValidator> validatorsList, BusinessDTO objectToValidate)
        {
            bool valid = true;
            // Recorded so overrides of ProcessValidator or OverrideValidator can see the list in
            // progress.
            ListBeingRun = validatorsList;
            foreach (IDTOValidator validator in validatorsList)
            {
                // An abort stops the loop, and the remaining validators do not run.
                if (!ProcessValidator(validator, objectToValidate, ref valid)) return false;
            }
            return valid;
        }

        protected virtual bool InternalValidate(BusinessDTO objectToValidate)
        {
            return RunValidationGroup(Validators, objectToValidate);
        }

        /// <summary>
        /// Set only in ProcessValidator and never cleared, so it stays true for the life of this
        /// instance.
        /// </summary>
        private bool _criticalValidatorFailed;

        public bool CriticalValidatorFailed
        {
            get
            {
                return _criticalValidatorFailed;
            }
        }

        private List<string> _validatorsRun;

        /// <summary>
        /// Created on first read. Validate does not clear it; a parent group clears a nested
        /// group's list before running it.
        /// </summary>
        public List<string> ValidatorsRun
        {
            get
            {
                if (_validatorsRun == null)
                {
                    _validatorsRun = new List<string>();
                }
                return _validatorsRun;
            }
        }


        /// <summary>
        /// Runs an individual validator.
        /// </summary>
        /// <param name="validator">The validator to run</param>
        /// <param name="objectToValidate">The object to validate.</param>
        /// <param name="valid">if set to <c>true</c> [validation passed]. If set to false the value cannot
        /// be reset to true by this method</param>
        /// <returns>true if validation should continue, false if validation
        /// should be aborted - i.e. a critical validator has failed</returns>
        protected virtual bool ProcessValidator(IDTOValidator validator, BusinessDTO objectToValidate, ref bool valid)
        {
            // A validator runs if it is not a ValidatorBase, the object is null, dirty-only is
            // off, the object is dirty or new, or the validator has RunIfNotDirty set.
            ValidatorBase validatorBase = null;
            bool criticalValidator = false;
            bool validatorPassed = true;
            var validatorGroup = validator as DTOValidatorGroup;

            // A nested group receives the group IDs but not criticality. Its own validators decide
            // that.
            if (validatorGroup != null) //validator is a group so need to pass on the group message identifiers
            {
                //we cast here so we need to allow for the fact that we might be passed an alternate implementation of
                //IDTOValidatorGroup that doesnt inherit from DTOValidatorGroup.
                validatorGroup.GroupMessageID = GroupMessageID;
                validatorGroup.GroupBaseParameters = GroupBaseParameters;
                // Cleared so the parent copies only names from this run.
                validatorGroup.ValidatorsRun.Clear();
            }
            else
            {
                validatorBase = validator as ValidatorBase;
                if (validatorBase != null)
                {
                    validatorBase.GroupBaseParameters = GroupBaseParameters;
                    validatorBase.GroupMessageID = GroupMessageID;
                    criticalValidator = validatorBase.IsCritical;
                }
            }

            //Add check to see if the dto is dirty, new or RunIfNotDirty is true and only run if one of these conditions fails
            //or if dirty only has been set to false by the calling process
            if ((validatorBase == null) || (objectToValidate == null) || (!ValidateDirtyOnly) || (objectToValidate.IsDirty || objectToValidate.IsNew || validatorBase.RunIfNotDirty))
            {
                if (validatorGroup != null)
                {
                    validatorGroup.ValidationMode = this.ValidationMode;
                    // The validator runs first, even when valid is already false, so every
                    // validator still adds its messages. A pass never turns false back to true.
                    valid = validatorGroup.Validate(objectToValidate) && valid;
                    ValidatorsRun.AddRange(validatorGroup.ValidatorsRun);
                }
                else
                {
                    // When the override returns true, the validator is neither run nor added to
                    // ValidatorsRun.
                    if (!OverrideValidator(validatorBase, objectToValidate, ref valid))
                    {
                        validator.ValidationMode = this.ValidationMode;
                        validatorPassed = validator.Validate(objectToValidate);
                        valid = validatorPassed && valid;
                        if (validatorBase != null) ValidatorsRun.Add(validatorBase.WhoAmI);
                    }
                }
                //don't let the validation of a slightly less critical validator cause valid to go
                //back to being true after it has been set to false by a more important validator
                //validatorBase is null in the case that this validator is another group - in which case the individual validators
                //will take on the criticality settings if necessary.
                if ((!validatorPassed) && criticalValidator)
                {
                    _criticalValidatorFailed = true;
                }
                // In SaveOnCriticalFail mode any failure aborts the group. Otherwise only a
                // failing critical validator does.
                if ((!validatorPassed && criticalValidator) || (!valid && ValidationMode == ValidationMode.SaveOnCriticalFail))
                {
                    return false;
                }
            }

            // Validators skipped by the dirty check leave valid unchanged and let the group go on.
            return true;
        }

        /// <summary>
        /// This method provides the opportunity for a validation group to either replace the
        /// validator run by another validator or else run a different validator along side the examined
        /// validator. If the return value from this method is true then the examined validator is not run,
        /// so this should be used when replacing the execution of a validator. You can the set the valid parameter
        /// here to set the final validation result of the validation group. Conversly, if you wish to add
        /// a different validator and also run the original validator, then the recommendation is that you
        /// return false from this method so that the original validator is run aswell. However, be careful
        /// not to reset the validation result back to valid after another validator has run if the
        /// "baseDTOValidator" is critical - this could mean two error messages - one from the critical validator
        /// and one from the new validator!
        /// </summary>
        /// <param name="baseDTOValidator">The base DTO validator.</param>
        /// <param name="businessDTO">The DTO this validator group is validating</param>
        /// <param name="valid">if set to <c>true</c> [valid]. Can be used to set the validation result of the overall validation group</param>
        /// <returns>
        /// true if this method has replaced the examined validator, otherwise false
        /// </returns>
        protected virtual bool OverrideValidator(ValidatorBase baseDTOValidator, BusinessDTO businessDTO, ref bool valid)
        {
            // By default nothing is replaced.
            return false;
        }

        /// <summary>
        /// Gets or sets the fast validate property
        /// </summary>
        public bool FastValidate { get; set; }

        public override ValidationMode ValidationMode
        {
            get
            {
                return base.ValidationMode;
            }

            set
            {
                // FastValidate is true only for SaveOnCriticalFail.
                FastValidate = value == ValidationMode.SaveOnCriticalFail;  // "on critical fail" is the optimization setting so turn on everything, otherwise turn off
                base.ValidationMode = value;
            }
        }
    }
}
