/*
 * Builds a fixed-size multi-column dropdown named CboCompanies. Once the dispatcher is idle, it
 * adds Name and Description columns read by reflection from CompanyDetailDTO, sizes them one to
 * three, and then raises ComboLoaded.
 */
using System;
using System.Reflection;
using System.Windows;
using System.Windows.Media;
using System.Windows.Threading;
using Prilelia.API.Types.Models;
using Prilelia.Wpf.UserControls;
using C1.WPF.DataGrid;

namespace Prilelia.Excelerator.UI.UserControls
{
	public class CompanyDropdownCombo : WPFMultiColumnCombo
	{
		/// <summary>
		/// Raised from the idle callback after the columns exist, so subscribers attached before
		/// then can rely on the column setup.
		/// </summary>
		public EventHandler ComboLoaded;
		public CompanyDropdownCombo()
		{
			Height = 35;
			Width = 200;
			Margin = new Thickness(0, 5, 5, 5);
			Padding = new Thickness(0, 5, 5, 5);
			VerticalAlignment = VerticalAlignment.Center;
			FontFamily = new FontFamily("LightFont");
			Name = "CboCompanies";
			DropDownWidth = 400;

			Dispatcher.BeginInvoke(DispatcherPriority.ContextIdle, new System.Action(() =>
			{
				var dataModel = typeof(CompanyDetailDTO);
            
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

				// Star widths split the available width in a 1:3 ratio. With DropDownWidth 400,
				// the name column gets about 100 and the description about 300, less any borders.
				Columns[0].Width = new DataGridLength(1, DataGridUnitType.Star);
				Columns[1].Width = new DataGridLength(3, DataGridUnitType.Star);

				ComboLoaded(this, new EventArgs());
			}));
		}
	}
}
