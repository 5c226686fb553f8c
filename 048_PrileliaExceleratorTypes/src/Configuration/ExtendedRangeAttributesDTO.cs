/*
 * Formatting options applied when a range is written to a sheet, plus the colour set for its
 * columns. CopyFrom copies one instance onto another field by field. It copies colours into the
 * existing ColumnColoursDTO through Copy, so the two instances do not share one colour object.
 */
namespace Prilelia.Excelerator.Types.Configuration
{
    public class ExtendedRangeAttributesDTO
    {
        /// <summary>
        /// ColumnColours has a private setter and is created only here, so it is never null on an
        /// instance built by this constructor.
        /// </summary>
        public ExtendedRangeAttributesDTO()
        {
            ColumnColours = new ColumnColoursDTO();
        }

        public bool AddColumnHeadings { get; set; }
        public bool AddHeaderLabels { get; set; }

        public bool AddToolTips { get; set; }
        public bool AddValidation { get;  set; }
        public bool AddCellFormat { get; set; }
        public string ListSeparator { get; set; }
        public ColumnColoursDTO ColumnColours { get; private set; }
        public bool BoldRangeHeadings { get; set; }
        public string DecimalSeparator { get; set; }
        public bool DoNotAddBoxLinesIfColoured { get; set; }
        public int SetForceColumnWidth { get; set; }
        public bool AddLineAtBottomOfRange { get; set; }
        public bool AddHeadingsBorder { get; set; }
        public bool WrapHeaderText { get; set; }
        public bool AutoShiftOnRangeCreation { get; set; }

        /// <summary>
        /// All sixteen properties are assigned, and a null Source throws before anything is
        /// assigned. Any new property needs its own line here, or copies leave it at its old value.
        /// </summary>
        public void CopyFrom(ExtendedRangeAttributesDTO Source)
        {
            AddCellFormat = Source.AddCellFormat;
            AddColumnHeadings = Source.AddColumnHeadings;
            AddHeadingsBorder = Source.AddHeadingsBorder;
            AddLineAtBottomOfRange = Source.AddLineAtBottomOfRange;
            AddToolTips = Source.AddToolTips;
            AddValidation = Source.AddValidation;
            DoNotAddBoxLinesIfColoured = Source.DoNotAddBoxLinesIfColoured;
            BoldRangeHeadings = Source.BoldRangeHeadings;
            ListSeparator = Source.ListSeparator;
            SetForceColumnWidth = Source.SetForceColumnWidth;
            WrapHeaderText = Source.WrapHeaderText;
            // Copies into the target's own colour object rather than taking Source's reference,
            // which keeps the two instances independent.
            ColumnColours.Copy(Source.ColumnColours);
            DecimalSeparator = Source.DecimalSeparator;
            this.AddHeaderLabels= Source.AddHeaderLabels;
            AutoShiftOnRangeCreation = Source.AutoShiftOnRangeCreation;
            this.IgnoreAllFormatting = Source.IgnoreAllFormatting;
        }

        public bool IgnoreAllFormatting { get; set; }
    }

    public class ColumnColoursDTO
    {
        /// <summary>
        /// Copies all five values. The colour strings become shared references, but strings cannot
        /// be changed in place.
        /// </summary>
        public void Copy(ColumnColoursDTO sourceObject)
        {
            HeadingColour = sourceObject.HeadingColour;
            ColumnColour = sourceObject.ColumnColour;
            AlternateColumnColour = sourceObject.AlternateColumnColour;
            EnableAlternateRangeColour = sourceObject.EnableAlternateRangeColour;
            EnableRangeColour = sourceObject.EnableRangeColour;
        }

        public string HeadingColour { get; set; }
        public string AlternateColumnColour { get; set; }
        public string ColumnColour { get; set; }
        public bool EnableRangeColour { get; set; }
        public bool EnableAlternateRangeColour { get; set; }
    }
}
