/*
 * Runs a fixed list of validators as one group and keeps each member's validation mode in step
 * with the group's own.
 */
using System;
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base.Enums;

namespace Prilelia.Sage200.Server.Validation
{
    public class ValidatorGroup : S200DTOValidatorGroup
    {
        private readonly List<IDTOValidator> _validators;

        public ValidatorGroup(List<IDTOValidator> validators)
        {
            _validators = validators ?? throw new ArgumentNullException(nameof(validators));
        }

        public override ValidationMode ValidationMode
        {
            get => base.ValidationMode;
            set
            {
               // The mode is written to each validator before the group's own value, so members
               // take whatever mode the group is given.
               _validators?.ForEach(validator => { validator.ValidationMode = value; });
               base.ValidationMode = value;
            }
        }
        /// <summary>
        /// Returns the caller's list itself, so later changes to that list alter the group.
        /// </summary>
        protected override List<IDTOValidator> Validators => _validators;
    }
}
