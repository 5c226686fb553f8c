namespace Prilelia.API.Common.Validation {

	/// <summary>
	/// Provides options for Rules Manager.
	/// </summary>
	public enum ValidationMode {

		/// <summary>
		/// ValidationMode is not set. This value indicates a failure in code.
		/// </summary>
		NotSet = 0,

		/// <summary>
		/// Only validation of all entities be done; and the changes in entity data are not going to be saved in database.
		/// </summary>
		Validation = 1,

		/// <summary>
		/// Entities will be validated and the changes in data will be saved in database.
		/// </summary>
		Save = 2
	}
}
