namespace Prilelia.Excelerator.Sage200.Services.PriceBands
{
    /// <summary>
    /// Chooses how price band columns are laid out in the input sheet.
    /// </summary>
    public enum PriceBandInputType
    {
        /// <summary>
        /// Input for each x is in their own column
        /// </summary>
        SideBySide,

        /// <summary>
        /// columns contain slight identifers that can be used to interpret each price band
        /// </summary>
        ListType

    }
}
