using Prilelia.Excelerator.Types.MetaData;

namespace Prilelia.Excelerator.Types.Ranges
{
    /// <summary>
    ///     Additional information relevant to a range
    /// </summary>
    public class RangeStatus
    {
        public PropertyName PropertyName { get; set; }

        /// <summary>
        /// Number of cells in the range; 1 with UsedAsHeader marks a header cell.
        /// </summary>
        public int RangeSize { get; set; }

        public bool UsedAsHeader { get; set; }

        //The range that is referred to in the sheet data tab
        public string RefersTo { get; set; }

        public RangeStatus(PropertyName propertyName, int rangeSize, bool usedAsHeader)
            : this(propertyName, rangeSize)
        {
            UsedAsHeader = usedAsHeader;
        }

        public RangeStatus(PropertyName propertyName, int rangeSize)
            : this(propertyName)
        {
            RangeSize = rangeSize;
        }

        public RangeStatus(PropertyName propertyName)
        {
            PropertyName = propertyName;
        }
    }
}
