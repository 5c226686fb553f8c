namespace Prilelia.API.Common.Validation
{
    using System.Collections.Generic;
	/// <summary>
    /// This object will have a collection of IDTOValidators that will be ran and all results consolidated from each run.
	/// </summary>
    /// <preliminary>TBI.</preliminary>
    /// <revision number="0.08" date="2007-09-26" />
	public interface IDTOValidatorGroup:IDTOValidator
	{
		/// <summary>
		/// Gets or sets whether to run critical validators before the rest or not. If there is only 1 critical validator, if
		/// it fails, the validator will exit without running any other validators. provided always run critical validator is set to false.
		/// </summary>
		/// <value>Defualt is true.</value>
        /// <remarks>
        /// More revision needed as it might be better to have a property called RunCriticalValidatorsFirst. Review design after
        /// so see how to order the validators easier and nicer.
        /// </remarks>
        bool FastValidate { get; set; }

		/// <summary>
		/// If the validator group contains a validator that is marked critical, it will return as true.
		/// If FastValidate is true and a critical validator fails, the process will exit. So this property in action, might return
		/// false but in fact validation exited before continueing due to a critical validator failure.
		/// </summary>
		bool CriticalValidatorFailed { get; }

		/// <summary>
		/// string list of validators that were run as part of the group.
		/// </summary>
		List<string> ValidatorsRun { get; }


	}
}
