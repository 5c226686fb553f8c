using System;
using Prilelia.API.Common;
using Prilelia.DTO.Base;
using System.Collections.Generic;
using Prilelia.DTO.Base.Core;

namespace Prilelia.API.Common.Validation
{
    /// <summary>
    /// A tiered validation group. Validates a DTO and its children.
    /// </summary>
    /// <typeparam name="TBaseDTO">The top level DTO to validate</typeparam>
    /// <remarks>The TBaseDTO can be any level DTO in the tree of objects that
    /// will be validated so it is possible to validate a child object and its
    /// children rather than start with a top level DTO.</remarks>
    public abstract class TieredDTOValidatorGroup<TBaseDTO> : DTOValidatorBase<TBaseDTO> where TBaseDTO : BusinessDTO
    {
        /// <summary>
        /// Gets or sets the validation mode. When set to false validation stops
        /// if a critical validator fails. When set to true - all valdiators
        /// are run and any critical validations are identified in the log so they
        /// can be removed
        /// </summary>
        /// <value>
        ///   <c>true</c> if [validation mode]; otherwise, <c>false</c>.
        /// </value>
        public bool ValidationMode { get; set; }

        /// <summary>
        /// Gets the max level validated.
        /// </summary>
        /// <value>The max level validated.</value>
        public int MaxLevelValidated { get; private set; }


        public delegate void LevelValidBeforeChildrenEventHandler(BusinessDTO dto, int groupIndex);
        public event LevelValidBeforeChildrenEventHandler LevelValidBeforeChildren;
        public delegate void LevelValidAfterChildrenEventHandler(BusinessDTO dto, int groupIndex);
        public event LevelValidAfterChildrenEventHandler LevelValidAfterChildren;


        protected Dictionary<Type, IDTOValidatorGroup> _beforeChildrenValidators;
        protected Dictionary<Type, IDTOValidatorGroup> _afterChildrenValidators;

        /// <summary>
        /// Validates the group.
        /// </summary>
        /// <param name="dto">The DTO.</param>
        /// <param name="groupIndex">Index of this.</param>
        /// <param name="criticalFailure">if set to <c>true</c> [critical failure]. Should always be set to false when the function is called. This 
        /// reference parameter allows the function to indicate to recursive call in the hierarchy that a critical error
        /// has occurred so we can set ValidMode to false for all calls and then a call with a valid validator will 
        /// not reset the validation result to true</param>
        protected virtual bool ValidateGroup(BusinessDTO dto, int groupIndex, ref bool criticalFailure)
        {
            // ValidationMode here is this class's own bool, which hides the inherited enum. When
            // false, a critical failure anywhere in the tree makes every later call return false
            // without running anything, because criticalFailure is shared by ref.
            if (!ValidationMode)
            {
                if (criticalFailure)
                {
                    return false;
                }
            }
            // Counts levels starting at 1. A root with children and grandchildren gives 3.
            MaxLevelValidated = Math.Max(groupIndex + 1, MaxLevelValidated);

            IDTOValidatorGroup validator = null;
            bool valid;
            bool result = true;

            // Lookup is by exact runtime type, so a registration for a base type does not match a
            // derived DTO.
            if (BeforeChildrenValidators.TryGetValue(dto.GetType(), out validator))
            {
                valid = validator.Validate(dto);
                ValidatorsRun.AddRange(validator.ValidatorsRun);

                if (!valid)
                {
                    result = false;
                    // In stop mode any failure counts as critical.
                    if (!ValidationMode || validator.IsCritical || validator.CriticalValidatorFailed)
                    {
                        criticalFailure = true;
                        return false;
                    }
                }
            }

            // Fires only when the before-children validator passed or its failure was tolerated.
            if (LevelValidBeforeChildren != null)
            {
                LevelValidBeforeChildren(dto, groupIndex);
            }

            IEditableBusinessObject editObject = dto as IEditableBusinessObject;
            if (editObject != null && editObject.Children != null)
            {
                foreach (BusinessDTO child in editObject.Children)
                {
                    // Children are validated depth first in Children order, each one level deeper.
                    // In continue mode the loop goes on past a failing child.
                    valid = ValidateGroup(child, groupIndex + 1, ref criticalFailure);
                    result = result && valid;
                    if (!ValidationMode && !valid)
                    {
                        return valid;
                    }
                }
            }

            if (LevelValidAfterChildren != null)
            {
                LevelValidAfterChildren(dto, groupIndex);
            }

            if (AfterChildrenValidators.TryGetValue(dto.GetType(), out validator))
            {
                valid = validator.Validate(dto);
                ValidatorsRun.AddRange(validator.ValidatorsRun);

                if (!valid)
                {
                    if (!ValidationMode || validator.IsCritical || validator.CriticalValidatorFailed)
                    {
                        criticalFailure = true;
                        return false;
                    }
                    else
                    {
                        // A tolerated failure still returns false, but criticalFailure is left
                        // unset.
                        return valid;
                    }
                }

            }
            return result;
        }

        /// <summary>
        /// groupIndex is passed by ref but never changed.
        /// </summary>
        protected bool ValidateGroup(BusinessDTO dto, ref int groupIndex)
        {
            bool criticalFailure = false;

            return ValidateGroup(dto, groupIndex, ref criticalFailure);
        }

        /// <summary>
        /// Internal validation method that
        /// starts the Validation of the structural tier
        /// </summary>
        /// <param name="validationContext">The business DTO.</param>
        /// <returns></returns>
        protected override bool InternalValidate(TBaseDTO validationContext)
        {
            int groupIndex = 0;
            // MaxLevelValidated is reset for each run, but ValidatorsRun is not.
            MaxLevelValidated = 0;

            return ValidateGroup(validationContext, ref groupIndex);
        }

        /// <summary>
        /// Method that inheriting classes must override to add validators to
        /// the validators collection
        /// </summary>
        protected abstract void AddValidators();

        /// <summary>
        /// Gets the before children validators dictionary.
        /// </summary>
        /// <value>The children validators dictionary.</value>
        protected Dictionary<Type, IDTOValidatorGroup> BeforeChildrenValidators
        {
            get
            {
                // Both dictionaries are created together and AddValidators runs once, on first
                // access to either property. The fields are set before the call, so AddValidators
                // can use either property without recursing.
                if (_beforeChildrenValidators == null)
                {
                    _beforeChildrenValidators = new Dictionary<Type, IDTOValidatorGroup>();
                    _afterChildrenValidators = new Dictionary<Type, IDTOValidatorGroup>();
                    AddValidators();
                }

                return _beforeChildrenValidators;
            }
        }

        /// <summary>
        /// Gets the after children validators dictionary.
        /// </summary>
        /// <value>The children validators dictionary.</value>
        protected Dictionary<Type, IDTOValidatorGroup> AfterChildrenValidators
        {
            get
            {
                if (_afterChildrenValidators == null)
                {
                    _beforeChildrenValidators = new Dictionary<Type, IDTOValidatorGroup>();
                    _afterChildrenValidators = new Dictionary<Type, IDTOValidatorGroup>();
                    AddValidators();
                }

                return _afterChildrenValidators;
            }
        }

        /// <summary>
        /// Accumulates across runs until a caller clears it.
        /// </summary>
        public List<string> ValidatorsRun { get; private set; } = new List<string>();
    }
}
