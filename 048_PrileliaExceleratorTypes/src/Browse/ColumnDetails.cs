/*
 * Describes one column of a browse grid: its caption, the property of the row object it shows, a
 * width with its unit type, and a horizontal alignment. The constructors chain, and each adds one
 * setting to a simpler one. Every constructor that takes a width goes through the ColumnWidth
 * setter, which forces ColumnWidthType to Pixel.
 */
namespace Prilelia.Excelerator.Types.Browse
{
    public class ColumnDetails
    {
        /// <summary>
        /// Percentage50 and Proportional name Star: columns that each take a share of the width
        /// left over.
        /// </summary>
        public enum DataGridUnitType
        {
            /// <summary>
            /// DefaultType is 0, so a column whose width type is never set reports DefaultType.
            /// </summary>
            DefaultType,
            Auto,
            Star,
            Pixel,
            Percentage50 = Star,
            Proportional = Star
        }



        private int _columnWidth;

        public ColumnDetails()
        {
        }

        /// <summary>
        /// Uses the property name as the caption as well.
        /// </summary>
        public ColumnDetails(string boundProperty) : this(boundProperty, boundProperty)
        {
        }

        public ColumnDetails(string caption, string boundProperty)
        {
            Caption = caption;
            BoundProperty = boundProperty;
        }

        public ColumnDetails(string caption, string boundProperty, int columnWidth) : this(caption, boundProperty)
        {
            ColumnWidth = columnWidth;
        }


        /// <summary>
        /// Passes a width of 0, so a column built this way has ColumnWidthType Pixel and width 0,
        /// not DefaultType.
        /// </summary>
        public ColumnDetails(string caption, string boundProperty, HorizontalAlignment alignment) : this(caption, boundProperty, 0, alignment)
        {
        }

        public ColumnDetails(string caption, string boundProperty, int columnWidth, HorizontalAlignment alignment) : this(caption, boundProperty, columnWidth)
        {
            Alignment = alignment;
        }

        public string Caption { get; set; }
        public string BoundProperty { get; set; }
        public DataGridUnitType ColumnWidthType { get; set; }

        /// <summary>
        /// Returns the same instance so calls can be chained. Setting ColumnWidth afterwards
        /// switches the type back to Pixel, so the order of the two calls matters.
        /// </summary>
        public ColumnDetails SetColumnWidthType(DataGridUnitType type)
        {
            ColumnWidthType = type;
            return this;
        }

        public int ColumnWidth
        {
            get => _columnWidth;
            set
            {
                _columnWidth = value;
                ColumnWidthType = DataGridUnitType.Pixel;
            }
        }

        public HorizontalAlignment Alignment { get; set; }

        internal int Index { get; set; }

        public enum HorizontalAlignment
        {
            Left,

            Right,

            Center
        }
    }
}
