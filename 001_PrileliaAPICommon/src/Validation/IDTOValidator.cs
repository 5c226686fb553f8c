namespace Prilelia.API.Common.Validation
{
	#region Using Directives
	using Prilelia.DTO.Base;
    using Prilelia.DTO.Base.Interfaces;
	#endregion Using Directives

	/// <summary>
    /// Description of IDTOValidator.
	/// </summary>
    /// <preliminary>TBI.</preliminary>
    /// <revision number="0.08" date="2007-09-26" />
	public interface IDTOValidator : IValidator, IIgnorableEventRaiser
	{
	#region Methods
        /// <summary>
        /// validate a single business dto.
        /// </summary>
        bool Validate(BusinessDTO objectToValidate);
        #endregion Methods


    }
}
