using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Prilelia.Excelerator.Shared.UserControls
{
	/// <summary>
	/// This custom TableLayoutPanel allows users to hide (and subsequently restore) single or even multiple rows within the panel.
	/// </summary>
	public class ExtendedTableLayoutPanel : TableLayoutPanel
	{
		/// <summary>
		/// Row styles captured at the last resize, indexed by row; RestoreRows reads back from
		/// these.
		/// </summary>
		private List<RowStyle> _StoredRowStyles = new List<RowStyle>();

		public ExtendedTableLayoutPanel() : base()
		{
			// Each resize re-captures the row styles, so the stored sizes track the latest layout.
			this.Resize += this.ResizeHandler;
		}

		/// <summary>
		/// Stores the original row styles (size) so we can restore them later
		/// </summary>
		protected void StoreRowSizes()
		{
			var Previous = new List<RowStyle>(_StoredRowStyles);
			_StoredRowStyles.Clear();
			// ReSharper disable once LoopCanBeConvertedToQuery
			foreach (var Style in RowStyles)
			{
				var Current = (RowStyle)Style;
				int Index = _StoredRowStyles.Count;
				// A hidden (zero height) row keeps its previously stored size.
				if (Current.SizeType == SizeType.Absolute && Current.Height == 0 && Index < Previous.Count)
					Current = Previous[Index];
				_StoredRowStyles.Add(Current);
			}
		}

		/// <summary>
		/// Hides a list of rows (i.e. the rows that contain the controls)
		/// </summary>
		/// <param name="controlList">The list of controls in the rows to hide</param>
		public void HideRows(List<Control> controlList)
		{
			//First unhook the event handler
			this.Resize -= this.ResizeHandler;

			foreach (Control ctrl in controlList)
			{
				int row = GetRow(ctrl);
				// A zero Absolute height collapses the row while its controls stay in place.
				RowStyles[row] = new RowStyle(SizeType.Absolute, 0);
			}

			//Hook the event handler back up
			this.Resize += this.ResizeHandler;
		}

		public void SetRowStyle(Control controlInRow, RowStyle RowStyle)
		{
			// GetRow returns -1 for a control with no cell, which makes this indexer throw.
			int row = GetRow(controlInRow);
			RowStyles[row] = RowStyle;
		}

		public void HideRow(Control controlInRow)
		{
			SetRowStyle(controlInRow, new RowStyle(SizeType.Absolute, 0));
		}

		/// <summary>
		/// Restores a list of rows (i.e. the rows that contain the controls)
		/// </summary>
		/// <param name="controlList">The list of controls in the rows to restore</param>
		public void RestoreRows(List<Control> controlList)
		{
			//First unhook the event handler
			this.Resize -= this.ResizeHandler;
			foreach (Control ctrl in controlList)
			{
				int row = GetRow(ctrl);
				// Copies the stored size type and height into a new style; a row index beyond
				// the stored list throws.
				RowStyles[row] = new RowStyle(_StoredRowStyles[row].SizeType, _StoredRowStyles[row].Height);
			}

			//Hook the event handler back up
			this.Resize += this.ResizeHandler;
		}

		public void ResizeHandler(object sender, EventArgs e)
		{
			StoreRowSizes();
		}
	}
}
