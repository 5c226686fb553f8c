/*
 * Multi-column combo listing price bands, with Name, Description and PriceBandType columns taken
 * from PriceBandBrowseDTO by reflection.
 */
using C1.WPF.DataGrid;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Wpf.UserControls;
using System;
using System.Reflection;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI
{
    public class PriceBandDropDown : WPFMultiColumnCombo
    {
        public PriceBandDropDown() : base()
        {
            Type type = typeof(PriceBandBrowseDTO);

            PropertyInfo pi = type.GetProperty("Name");
            // If the DTO lacks a property, that column is skipped rather than added.
            if (pi != null) Columns.Add(new DataGridTextColumn(pi));

            pi = type.GetProperty("Description");
            if (pi != null) Columns.Add(new DataGridTextColumn(pi));

            pi = type.GetProperty("PriceBandType");
            if (pi != null) Columns.Add(new DataGridTextColumn(pi));

            // The closed combo shows the band's Name.
            DisplayMember = "Name";
        }
    }
}
