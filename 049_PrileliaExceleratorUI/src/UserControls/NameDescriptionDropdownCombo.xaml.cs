/*
 * Sets up a fixed-size multi-column dropdown. Once the dispatcher is idle, it adds Name and
 * Description columns read by reflection from NameDescriptionViewModel and sizes them one to
 * three. Unlike CompanyDropdownCombo, it sets no Name and raises no event when the columns are
 * ready.
 */
using System;
using System.Reflection;
using System.Windows;
using System.Windows.Media;
using System.Windows.Threading;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf.UserControls;
using C1.WPF.DataGrid;

namespace Prilelia.Excelerator.UI.UserControls
{
	public class NameDescriptionDropdownCombo : WPFMultiColumnCombo
	{
		public NameDescriptionDropdownCombo()
		{
			Height = 35;
			Width = 200;
			Margin = new Thickness(0, 5, 5, 5);
			Padding = new Thickness(0, 5, 5, 5);
			VerticalAlignment = VerticalAlignment.Center;
			FontFamily = new FontFamily("LightFont");
			DropDownWidth = 400;

			// Deferred to ContextIdle, so code that runs right after construction sees no columns
			// yet.
			Dispatcher.BeginInvoke(DispatcherPriority.ContextIdle, new System.Action(() =>
			{
				var dataModel = typeof(NameDescriptionViewModel);
            
				PropertyInfo nameProperty = dataModel.GetProperty("Name");
				if (nameProperty != null)
				{
					Columns.Add(new DataGridTextColumn(nameProperty));
				}

				PropertyInfo descriptionProperty = dataModel.GetProperty("Description");
				if (descriptionProperty != null)
				{
					Columns.Add(new DataGridTextColumn(descriptionProperty));
				}

				Columns[0].Width = new DataGridLength(1, DataGridUnitType.Star);
				Columns[1].Width = new DataGridLength(3, DataGridUnitType.Star);

			}));
		}
	}
}
