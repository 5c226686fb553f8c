namespace Prilelia.Excelerator.Types.Enums
{
    /// <summary>
    /// The type of value that is held in an <see cref="OptionDefinitionDTO"/>.
    /// </summary>
    public enum OptionValueType
    {
        /// <summary>
        /// The value is a boolean
        /// </summary>
        Boolean,
        /// <summary>
        /// The value is a string.
        /// </summary>
        String,
        /// <summary>
        /// The value is a numeric.
        /// </summary>
        Numeric,
    }
}
