using System.Windows;
using System.Windows.Controls;
using Prilelia.Wpf.ViewModels;


namespace Prilelia.Wpf.UserControls
{
	/// <summary>
	/// Interaction logic for AsyncStatus.xaml
	/// </summary>
	public partial class AsyncStatus : UserControl
	{
		/// <summary>
		/// InitializeComponent creates the named elements declared in AsyncStatus.xaml.
		/// </summary>
		public AsyncStatus()
		{
			InitializeComponent();
		}
	}
}
