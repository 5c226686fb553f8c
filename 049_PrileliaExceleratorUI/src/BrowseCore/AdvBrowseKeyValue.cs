/*
 * Shows a two-column browse over code-and-name items: the first column shows Code and the second
 * shows Name. Headings and widths come from overridable properties, and each subclass must supply
 * the caption and first heading. The window's width and height are derived from the column widths
 * and the number of values, and the Code is the value written back as the primary column.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Ranges;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public abstract class AdvBrowseKeyValue : SimpleBrowseKeyValue
    {
        protected AdvBrowseKeyValue(IBrowseExceleratorBaseParams browseExceleratorBaseParams) : base(browseExceleratorBaseParams)
        {
        }

        protected abstract string BrowseCaption { get; }

        protected virtual int FirstColumnWidth { get; private set; } = 80;
        protected virtual int SecondColumnWidth { get; private set; } = 150;
        protected virtual string SecondColumnHeading { get; private set; } = "Description";
        protected abstract string FirstColumnHeading { get; }

        protected override void ConfigureBrowse()
        {
            var props = new List<ColumnDetails>();
            props.Add(ColumnFactory.Create(FirstColumnHeading, x => x.Code, FirstColumnWidth));
            props.Add(ColumnFactory.Create(SecondColumnHeading, x => x.Name, SecondColumnWidth));

            ItemSource.PropertiesToDisplay = props;
            ItemSource.Caption = BrowseCaption;
            ItemSource.PropertiesToDisplay = props;
        }

        protected override bool IsMultiSelectionAllowed { get; set; }

        /// <summary>
        /// With the default widths the window is 80 + 150 + 150 = 380 wide.
        /// </summary>
        protected override int OverrideWidth => FirstColumnWidth + SecondColumnWidth + 150;
        /// <summary>
        /// Each value adds 40 to a base of 160, with a minimum of 200: 3 values give 280, and 0
        /// values give 160, which is raised to 200.
        /// </summary>
        protected override int OverrideHeight => Math.Max((ValueList.Count * 40) + 160, 200);
        protected override bool SupportsV2FilterAnticipation => true;

        protected override string PrimaryColumnValue(CodeAndNameDTO dto)
        {
            return dto.Code;
        }
    }
}
