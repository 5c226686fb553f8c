using Prilelia.Excelerator.Types.Browse;

namespace Prilelia.Excelerator.UI.Converters
{
    /// <summary>
    /// Turns a WPF horizontal alignment into a browse column's own alignment; none, left and
    /// stretch align left.
    /// </summary>
    public class HorizontalAlignmentConverter
    {
        public ColumnDetails.HorizontalAlignment Convert(System.Windows.HorizontalAlignment? alignment)
        {
            switch (alignment)
            {
                case System.Windows.HorizontalAlignment.Right:
                    return ColumnDetails.HorizontalAlignment.Right;
                case System.Windows.HorizontalAlignment.Center:
                    return ColumnDetails.HorizontalAlignment.Center;
                default:
                    return ColumnDetails.HorizontalAlignment.Left;
            }
        }
    }
}
