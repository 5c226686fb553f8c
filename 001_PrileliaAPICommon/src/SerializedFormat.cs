/// <summary>
/// Represent the format of the data going over the wire.
/// </summary>
/// <remarks>The pd core will need to specify the formats it supports for mode
/// routing. Basically, what type of data formats can come across the wire from
/// a particular model.</remarks>
public enum SerializedFormat
{
	/// <summary>
	/// The default binary format.
	/// </summary>
	Binary,
	/// <summary>
	/// An XML document representing the DTO fields.
	/// </summary>
	Document
}
