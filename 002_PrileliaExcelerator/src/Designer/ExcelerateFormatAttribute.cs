/*
 * Holds range-formatting options as a System.Configuration element. Every value lives in the base
 * class's property bag under the key named in its ConfigurationProperty attribute and is read back
 * by cast. ExtendedRangeAttributes carries the flags, two separators and a column width, and owns
 * a nested ColumnColours element holding three colours and two enable switches. Settings move
 * between instances through CopyFrom, and to and from ExtendedRangeAttributesDTO through CopyToDTO
 * and CopyFromDTO, where colours travel as HTML colour strings. SetStandardDetailFormat switches
 * on a fixed set of flags on top of whatever is already set.
 */
using System.Configuration;
using Prilelia.Excelerator.Types.Configuration;
using DrawingColour = System.Drawing.Color;
using DrawingColourTranslator = System.Drawing.ColorTranslator;

namespace Prilelia.Excelerator.Designer
{
    public class ExtendedRangeAttributes : ConfigurationElement
    {
        /// <summary>
        /// Each property reads and writes the base indexer with the same key string as its
        /// attribute, so the two strings must match. The string DefaultValue is turned into the
        /// property's type by the configuration system and returned while the value has not been
        /// set.
        /// </summary>
        [ConfigurationProperty("AddColumnHeadings", DefaultValue = "true", IsRequired = false)]
        public bool AddColumnHeadings
        {
            get
            {
                return (bool)this["AddColumnHeadings"];
            }

            set
            {
                this["AddColumnHeadings"] = value;
            }
        }

        [ConfigurationProperty("AddHeaderLabels", DefaultValue = "true", IsRequired = false)]
        public bool AddHeaderLabels
        {
            get
            {
                return (bool)this["AddHeaderLabels"];
            }

            set
            {
                this["AddHeaderLabels"] = value;
            }
        }

        [ConfigurationProperty("AddToolTips", DefaultValue = "true", IsRequired = false)]
        public bool AddToolTips
        {
            get
            {
                return (bool)this["AddToolTips"];
            }

            set
            {
                this["AddToolTips"] = value;
            }
        }

        [ConfigurationProperty("AddValidation", DefaultValue = "true", IsRequired = false)]
        public bool AddValidation
        {
            get
            {
                return (bool)this["AddValidation"];
            }

            set
            {
                this["AddValidation"] = value;
            }
        }

        [ConfigurationProperty("AddCellFormat", DefaultValue = "false", IsRequired = false)]
        public bool AddCellFormat
        {
            get
            {
                return (bool)this["AddCellFormat"];
            }

            set
            {
                this["AddCellFormat"] = value;
            }
        }

        /// <summary>
        /// Kept as a plain string and copied as-is by every copy method, with no check of its
        /// length or content.
        /// </summary>
        [ConfigurationProperty("ListSeparator", DefaultValue = "", IsRequired = false)]
        public string ListSeparator
        {
            get
            {
                return (string)this["ListSeparator"];
            }

            set
            {
                this["ListSeparator"] = value;
            }
        }

        /// <summary>
        /// Has no setter, so the nested element is always changed in place: CopyFrom goes through
        /// ColumnColours.Copy, and CopyFromDTO writes its members one by one instead of replacing
        /// it.
        /// </summary>
        [ConfigurationProperty("ColumnColours")]
        public ColumnColours ColumnColours
        {
            get
            {
                return (ColumnColours)this["ColumnColours"];
            }
        }

        [ConfigurationProperty("BoldRangeHeadings", DefaultValue = "false", IsRequired = false)]
        public bool BoldRangeHeadings
        {
            get
            {
                return (bool)this["BoldRangeHeadings"];
            }

            set
            {
                this["BoldRangeHeadings"] = value;
            }
        }

        [ConfigurationProperty("DecimalSeparator", DefaultValue = "", IsRequired = false)]
        public string DecimalSeparator
        {
            get
            {
                return (string)this["DecimalSeparator"];
            }

            set
            {
                this["DecimalSeparator"] = value;
            }
        }

        [ConfigurationProperty("DoNotAddBoxLinesIfColoured", DefaultValue = "false", IsRequired = false)]
        public bool DoNotAddBoxLinesIfColoured
        {
            get
            {
                return (bool)this["DoNotAddBoxLinesIfColoured"];
            }

            set
            {
                this["DoNotAddBoxLinesIfColoured"] = value;
            }
        }

        /// <summary>
        /// An int rather than a flag; all three copy methods pass it through unchanged, and nothing
        /// here checks its range.
        /// </summary>
        [ConfigurationProperty("SetForceColumnWidth", DefaultValue = "-1", IsRequired = false)]
        public int SetForceColumnWidth
        {
            get
            {
                return (int)this["SetForceColumnWidth"];
            }

            set
            {
                this["SetForceColumnWidth"] = value;
            }
        }

        [ConfigurationProperty("AddLineAtBottomOfRange", DefaultValue = "false", IsRequired = false)]
        public bool AddLineAtBottomOfRange
        {
            get
            {
                return (bool)this["AddLineAtBottomOfRange"];
            }

            set
            {
                this["AddLineAtBottomOfRange"] = value;
            }
        }

        [ConfigurationProperty("AddHeadingsBorder", DefaultValue = "false", IsRequired = false)]
        public bool AddHeadingsBorder
        {
            get
            {
                return (bool)this["AddHeadingsBorder"];
            }

            set
            {
                this["AddHeadingsBorder"] = value;
            }
        }

        [ConfigurationProperty("WrapHeaderText", DefaultValue = "false", IsRequired = false)]
        public bool WrapHeaderText
        {
            get
            {
                return (bool)this["WrapHeaderText"];
            }

            set
            {
                this["WrapHeaderText"] = value;
            }
        }

        [ConfigurationProperty("AutoShiftOnRangeCreation", DefaultValue = "false", IsRequired = false)]
        public bool AutoShiftOnRangeCreation
        {
            get
            {
                return (bool)this["AutoShiftOnRangeCreation"];
            }

            set
            {
                this["AutoShiftOnRangeCreation"] = value;
            }
        }

        /// <summary>
        /// Overwrites every option on this element with the one from Source. Source must be
        /// non-null, and so must its ColumnColours. Colours are not assigned but copied through
        /// ColumnColours.Copy, which also replaces a heading colour whose Name is "0" with White.
        /// </summary>
        public void CopyFrom(ExtendedRangeAttributes Source)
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
            ColumnColours.Copy(Source.ColumnColours);
            DecimalSeparator = Source.DecimalSeparator;
            AddHeaderLabels = Source.AddHeaderLabels;
            AutoShiftOnRangeCreation = Source.AutoShiftOnRangeCreation;
        }

        /// <summary>
        /// Turns on the heading border, bold headings and cell format. The bottom line is added
        /// only when ColumnColours.EnableRangeColour is already true, so set the colours before
        /// calling. With range colour off, AddLineAtBottomOfRange keeps whatever value it had, and
        /// the method never clears a flag.
        /// </summary>
        public void SetStandardDetailFormat()
        {
            AddHeadingsBorder = true;
            BoldRangeHeadings = true;
            AddCellFormat = true;
            if (ColumnColours.EnableRangeColour)
            {
                AddLineAtBottomOfRange = true;
            }
        }

        /// <summary>
        /// Fills a DTO supplied by the caller with every option. Both dto and dto.ColumnColours
        /// must already exist, because values are written into them rather than created.
        /// </summary>
        public void CopyToDTO(ExtendedRangeAttributesDTO dto)
        {
            dto.AddCellFormat = AddCellFormat;
            dto.AddColumnHeadings = AddColumnHeadings;
            dto.AddHeaderLabels = AddHeaderLabels;
            dto.AddHeadingsBorder = AddHeadingsBorder;
            dto.AddLineAtBottomOfRange = AddLineAtBottomOfRange;
            dto.AddToolTips = AddToolTips;
            dto.AddValidation = AddValidation;
            dto.AutoShiftOnRangeCreation = AutoShiftOnRangeCreation;
            dto.BoldRangeHeadings = BoldRangeHeadings;

            // Colours are stored in the DTO as strings made by ColorTranslator.ToHtml; CopyFromDTO
            // turns them back with ColorTranslator.FromHtml.
            dto.ColumnColours.HeadingColour = DrawingColourTranslator.ToHtml(ColumnColours.HeadingColour);
            dto.ColumnColours.ColumnColour = DrawingColourTranslator.ToHtml(ColumnColours.ColumnColour);
            dto.ColumnColours.AlternateColumnColour = DrawingColourTranslator.ToHtml(ColumnColours.AlternateColumnColour);

            dto.ColumnColours.EnableAlternateRangeColour = ColumnColours.EnableAlternateRangeColour;
            dto.ColumnColours.EnableRangeColour = ColumnColours.EnableRangeColour;
            dto.DecimalSeparator = DecimalSeparator;
            dto.DoNotAddBoxLinesIfColoured = DoNotAddBoxLinesIfColoured;
            dto.ListSeparator = ListSeparator;
            dto.SetForceColumnWidth = SetForceColumnWidth;
            dto.WrapHeaderText = WrapHeaderText;
        }

        /// <summary>
        /// Does the reverse of CopyToDTO and overwrites every option from dto, so dto and
        /// dto.ColumnColours must be non-null. Each colour string must be in a form
        /// ColorTranslator.FromHtml can parse. Unlike ColumnColours.Copy, no heading colour is
        /// replaced with White on this path.
        /// </summary>
        public void CopyFromDTO(ExtendedRangeAttributesDTO dto)
        {
            AddCellFormat = dto.AddCellFormat;
            AddColumnHeadings = dto.AddColumnHeadings;
            AddHeaderLabels = dto.AddHeaderLabels;
            AddHeadingsBorder = dto.AddHeadingsBorder;
            AddLineAtBottomOfRange = dto.AddLineAtBottomOfRange;
            AddToolTips = dto.AddToolTips;
            AddValidation = dto.AddValidation;
            AutoShiftOnRangeCreation = dto.AutoShiftOnRangeCreation;
            BoldRangeHeadings = dto.BoldRangeHeadings;

            ColumnColours.HeadingColour = DrawingColourTranslator.FromHtml(dto.ColumnColours.HeadingColour);
            ColumnColours.ColumnColour = DrawingColourTranslator.FromHtml(dto.ColumnColours.ColumnColour);
            ColumnColours.AlternateColumnColour = DrawingColourTranslator.FromHtml(dto.ColumnColours.AlternateColumnColour);

            ColumnColours.EnableAlternateRangeColour = dto.ColumnColours.EnableAlternateRangeColour;
            ColumnColours.EnableRangeColour = dto.ColumnColours.EnableRangeColour;
            DecimalSeparator = dto.DecimalSeparator;
            DoNotAddBoxLinesIfColoured = dto.DoNotAddBoxLinesIfColoured;
            ListSeparator = dto.ListSeparator;
            SetForceColumnWidth = dto.SetForceColumnWidth;
            WrapHeaderText = dto.WrapHeaderText;
        }
    }

    /// <summary>
    /// Nested element for the range colours. EnableRangeColour is the one value this file reads
    /// itself: SetStandardDetailFormat checks it before it adds the bottom line.
    /// </summary>
    public class ColumnColours : ConfigurationElement
    {
        /// <summary>
        /// Copies all five values from SourceObject, which must be non-null. After the copy, a
        /// heading colour whose Name is "0" is replaced with White, the same value as the attribute
        /// default. The column colour and alternate colour get no such replacement.
        /// </summary>
        public void Copy(ColumnColours SourceObject)
        {
            HeadingColour = SourceObject.HeadingColour;
            if (HeadingColour.Name == "0")
            {
                HeadingColour = DrawingColour.White;
            }

            ColumnColour = SourceObject.ColumnColour;
            AlternateColumnColour = SourceObject.AlternateColumnColour;
            EnableAlternateRangeColour = SourceObject.EnableAlternateRangeColour;
            EnableRangeColour = SourceObject.EnableRangeColour;
        }

        /// <summary>
        /// The property holds a System.Drawing.Color, and the configuration system converts the
        /// string default "White" into that type. The other two colour properties work the same
        /// way.
        /// </summary>
        [ConfigurationProperty("HeadingColour", DefaultValue = "White", IsRequired = false)]
        public DrawingColour HeadingColour
        {
            get
            {
                return (DrawingColour)this["HeadingColour"];
            }

            set
            {
                this["HeadingColour"] = value;
            }
        }

        [ConfigurationProperty("AlternateColumnColour", DefaultValue = "White", IsRequired = false)]
        public DrawingColour AlternateColumnColour
        {
            get
            {
                return (DrawingColour)this["AlternateColumnColour"];
            }

            set
            {
                this["AlternateColumnColour"] = value;
            }
        }

        [ConfigurationProperty("ColumnColour", DefaultValue = "White", IsRequired = false)]
        public DrawingColour ColumnColour
        {
            get
            {
                return (DrawingColour)this["ColumnColour"];
            }

            set
            {
                this["ColumnColour"] = value;
            }
        }

        /// <summary>
        /// False by default; while it stays false, SetStandardDetailFormat leaves
        /// AddLineAtBottomOfRange untouched.
        /// </summary>
        [ConfigurationProperty("EnableRangeColour", DefaultValue = "false", IsRequired = false)]
        public bool EnableRangeColour
        {
            get
            {
                return (bool)this["EnableRangeColour"];
            }

            set
            {
                this["EnableRangeColour"] = value;
            }
        }

        [ConfigurationProperty("EnableAlternateRangeColour", DefaultValue = "false", IsRequired = false)]
        public bool EnableAlternateRangeColour
        {
            get
            {
                return (bool)this["EnableAlternateRangeColour"];
            }

            set
            {
                this["EnableAlternateRangeColour"] = value;
            }
        }
    }
}
