namespace Prilelia.Excelerator.Core
{
    using Prilelia.Excelerator.Types.MetaData;

    /// <summary>
    /// Carries the metadata field plus a flag for whether an offset lands inside the block.
    /// </summary>
    public class MenuItemEnabledResult : ExcelMetaDataField
    {
        /// <summary>
        /// Indicates whether an item is within the block based on an offset
        /// </summary>
        public bool OffsetInRange { get; set; }
    }
}
