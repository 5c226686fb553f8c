/*
 * Multi-column combo listing price bands: it looks up Name, Description and PriceBandType on
 * PriceBandBrowseDTO by reflection, adds a text column for each property found in that order, and
 * shows Name as the selected item's text.
 */
using C1.WPF.DataGrid;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Wpf.UserControls;
using System;
using System.Reflection;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    public class PriceBandDropDown : WPFMultiColumnCombo
    {
        public PriceBandDropDown() : base()
        {
            Type browseType = typeof(PriceBandBrowseDTO);
            PropertyInfo prop = browseType.GetProperty("Name");
            // A property that is not found is skipped instead of throwing, so only its column is
            // lost.
            if (prop != null)
                Columns.Add(new DataGridTextColumn(prop));
            prop = browseType.GetProperty("Description");
            if (prop != null)
                Columns.Add(new DataGridTextColumn(prop));
            prop = browseType.GetProperty("PriceBandType");
            if (prop != null)
                Columns.Add(new DataGridTextColumn(prop));
            DisplayMember = nameof(PriceBandBrowseDTO.Name);

        }
    }
}
