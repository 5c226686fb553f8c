namespace Prilelia.API.Common
{
	#region Using Directives

	using System;

	#endregion Using Directives

	/// <summary>
	/// Provides the mechanism to find a value for a key from a stream.
	/// </summary>
	/// <remarks>
	/// This provides an [] operator to access the values by index/key values to make accessing
	/// easier.
	/// </remarks>
	/// <preliminary/>
	/// <revision number="0.01" date="08-08-2034" />
	public interface IMessageSource
	{
		#region Operators (indexers)

		/// <overloads>Two overloads for indexer [].</overloads>
		/// <summary>Represents an indexer function.</summary>
		/// <param name="name">The key of the item to retrieve.</param>
		/// <returns>A string representing the formatted message.</returns>
		string this[string name] { get; }

		/// <summary>Represents an indexer function.</summary>
		/// <param name="name">The key of the item to retrieve.</param> 
		/// <param name="arguments">The parameters to apply to the message.</param>
		/// <returns>A string representing the formatted message.</returns>
		string this[string name, params Object[] arguments] { get; }

		#endregion Operators (indexers)
	}
}
