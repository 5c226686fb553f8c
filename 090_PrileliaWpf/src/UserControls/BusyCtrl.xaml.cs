/*
 * Code-behind for a busy indicator whose only logic hands an async status view model to the
 * element named AsyncStatus as its DataContext.
 */
using System.Windows;
using System.Windows.Controls;
using Prilelia.Wpf.ViewModels;

namespace Prilelia.Wpf.UserControls
{
	/// <summary>
	/// Interaction logic for BusyCtrl.xaml
	/// </summary>
	public partial class BusyCtrl : UserControl
	{
		public BusyCtrl()
		{
			InitializeComponent();
		}

		public void SetAyncContext(Prilelia.Wpf.ViewModels.AsyncStatusViewModel asyncVM)
		{
			this.AsyncStatus.DataContext = asyncVM;
		}
	}
}
