/*
 * Wraps a calendar. Pressing Enter on the calendar or the control, or double-clicking when a date
 * is selected, invokes OnDateSelected. The control also releases the mouse capture that the
 * calendar holds after a date click, so the next click outside the calendar is not taken by it.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Prilelia.Excelerator.UI.UserControls
{
	public partial class DateSelectionControl : UserControl
	{
		public DateSelectionControl()
		{
			InitializeComponent();
			clSelection.MouseDoubleClick += CalenderDoubleClickHandler;
			EventHandler<SelectionChangedEventArgs> selectionChangedHandler = (object sender, SelectionChangedEventArgs args) =>
			{
				Mouse.Capture(null);
			};

			clSelection.SelectedDatesChanged -= selectionChangedHandler;
			clSelection.SelectedDatesChanged += selectionChangedHandler;
			clSelection.KeyDown += CatchKey;
	        
			// The control-level Enter handler is attached only once the dispatcher is idle after
			// construction.
			Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.ContextIdle, new System.Action(() =>
			{
				this.KeyDown += this.CatchControlKey;
			}));
		}

		#region EventHandlers
		private void CatchControlKey(object sender, KeyEventArgs e)
		{
			if (e.Key == Key.Return)
			{
				OnDateSelected();
			}
		}

		public System.Action OnDateSelected { get; set; }
		
		private void CalenderDoubleClickHandler(object sender, MouseEventArgs e)
		{
			// Double-clicks while no date is selected do nothing.
			if (clSelection.SelectedDate.HasValue)
			{
				OnDateSelected();
			}
		}

		private void CatchKey(object sender, KeyEventArgs e)
		{
			if (e.Key == Key.Return)
			{
				OnDateSelected();
			}
		}
		
		/// <summary>
		/// Mouse-up also releases the capture whenever the calendar or its inner item still holds
		/// it.
		/// </summary>
		protected override void OnPreviewMouseUp(MouseButtonEventArgs e)
		{
			base.OnPreviewMouseUp(e);
			if (Mouse.Captured is Calendar || Mouse.Captured is System.Windows.Controls.Primitives.CalendarItem)
			{
				Mouse.Capture(null);
			}
		}
		#endregion   
	}
}
