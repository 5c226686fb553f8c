/*
 * A multi-column combo that lists IDDescriptionViewModel items in an Id column and a Description
 * column, built by reflection from those property names. The static constructor redirects
 * default-style lookup to this type, so a style keyed on it applies.
 */
using Prilelia.Sage1000.UI.ViewModels;
using Prilelia.Wpf.Models;
using Prilelia.Wpf.UserControls;
using System.Linq;
using System.Windows;

namespace Prilelia.Sage1000.UI.Views
{
    class IDDescriptionMultiColumnCombo : WPFMultiColumnCombo
    {
        static IDDescriptionMultiColumnCombo()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(IDDescriptionMultiColumnCombo), new FrameworkPropertyMetadata(typeof(IDDescriptionMultiColumnCombo)));
        }

        public IDDescriptionMultiColumnCombo()
        {
            var dtoType = typeof(IDDescriptionViewModel);

            System.Reflection.PropertyInfo idProp = dtoType.GetProperty("Id");
            // If Id is missing, no columns are added. Description is tried only after Id, so when
            // it exists it is the second column added here.
            if (idProp != null)
            {
                Columns.Add(new C1.WPF.DataGrid.DataGridTextColumn(idProp));

                System.Reflection.PropertyInfo descProp = dtoType.GetProperty("Description");
                if (descProp != null)
                {
                    Columns.Add(new C1.WPF.DataGrid.DataGridTextColumn(descProp));

                    // Fixes the Description column at 160 units wide.
                    Columns.ElementAt(1).Width = new C1.WPF.DataGrid.DataGridLength(160);
                }
            }
        }
    }
}
