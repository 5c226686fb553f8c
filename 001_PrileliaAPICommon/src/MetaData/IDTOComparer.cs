namespace Prilelia.API.Common.MetaData
{
	#region Using Directives

    using System.Collections.Generic;
	using Prilelia.API.Types;

    #endregion Using Directives

	/// <summary>
	/// Specifies the method interface to compare DTO values.
	/// </summary>
	/// <remarks>Each DTO will need to have a comparer method implemented for that DTO.</remarks>
	/// <preliminary />
    /// <revision number="1.1" date="26/09/2019" />
	public interface IDTOComparer
	{
		#region Properties

		/// <summary>
		/// Checks all properties to see if they are in error.
		/// </summary>
		bool AllProperties { get; set; }

	    /// <summary>
        /// Merges the data from one comparison to another.
	    /// </summary>
	    bool MergeData { get; set; }

        /// <summary>
        /// Stops comparing Properties on finding the first difference. Default
        /// is False.
        /// </summary>
        bool StopOnFirstDifference { get; set; }

        /// <summary>
        /// This property allows the caller to specify which field or properties
        /// to ignore when doing a comparison. This is a MetaData key.
        /// </summary>
        List<string> IgnoreProperties { get; set; }

        #endregion Properties

        #region Methods


		/// <summary>
		/// Compares to DTO components.
		/// </summary>
		/// <param name="dtoExisting">Existing DTO for compare.</param>
		/// <param name="dtoNew">New DTO.</param>
		DTOCompareResults CompareDTO(object dtoExisting, object dtoNew);
		/// <summary>
		/// Compares to DTO components.
		/// </summary>
        /// <param name="dtoExisting">Existing DTO for compare.</param>
        /// <param name="dtoNew">New DTO.</param>
        /// <param name="extraInfo">Extra Details to assist in comparison.</param>
        DTOCompareResults CompareDTO(object dtoExisting, object dtoNew, string extraInfo);
        #endregion Methods
	}
	/// <summary>
	/// Specifies the method interface to compare DTO values.
	/// </summary>
	/// <remarks>Each DTO will need to have a comparer method implemented for that DTO.</remarks>
	/// <preliminary />
	/// <revision number="0.08" date="2007-09-25" />
	public interface IDTOComparer<T> : IDTOComparer
	{
		#region Methods


        /// <summary>
        /// Compares to DTO components.
        /// </summary>
        /// <param name="dtoExisting">Existing DTO for compare.</param>
        /// <param name="dtoNew">New DTO.</param>
		DTOCompareResults CompareDTO( T dtoExisting, T dtoNew );

        /// <summary>
        /// Compares to DTO components.
        /// </summary>
        /// <param name="dtoExisting">Existing DTO for compare.</param>
        /// <param name="dtoNew">New DTO.</param>
        /// <param name="extraInfo">Extra Details to assist in comparison.</param>
        DTOCompareResults CompareDTO( T dtoExisting, T dtoNew, string extraInfo );
        #endregion Methods
	}

}
