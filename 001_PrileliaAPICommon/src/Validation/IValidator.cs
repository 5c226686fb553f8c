using Prilelia.DTO.Base.Enums;
using Prilelia.DTO.Base.Interfaces;

namespace Prilelia.API.Common.Validation
{
    /// <summary>
    /// Base Validator interface for objects to validation other object.
    /// </summary>
    /// <preliminary>TBI.</preliminary>
    /// <revision number="0.08" date="2007-09-26" />
    public interface IValidator : IIgnorableEventRaiser
    {
        #region Properties
        /// <summary>
        /// Gets IsCritical. 
        /// </summary>
        /// <value>Gets whether the validator is marked is critical or not. If the validator 
        /// is marked so, on validation failure, it should report back to any validator group
        /// that the validator is marked is critical.If FastValidate is true and a critical 
        /// validator fails, the process will exit. So that the validator group this
        /// object belongs to, can set CriticalValidatorFailed property.
        ///</value>
        bool IsCritical { get; }

        /// <summary>
        /// Gets or sets the type of validation mode that will be applied for the
        /// validator.
        ///</summary>
        ValidationMode ValidationMode { get; set;}
        #endregion Properties
    }
}
