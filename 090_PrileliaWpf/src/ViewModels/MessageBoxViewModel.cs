/*
 * Message-box and progress view models built on the dialog base. They add Details text and a
 * nullable Percentage, and each change raises PropertyChanged. Both message-box constructors offer
 * OK and Cancel; the second one passes the caption and message text to the base.
 */
namespace Prilelia.Wpf.ViewModels
{
	public class MessageBoxViewModel : PrileliaDialogViewModel
	{
		#region fields viewmodel

		string _details;
		int? _percentage;
		#endregion

		#region properties viewmodel
		public string Details { get { return _details; } set { _details = value; OnPropertyChanged("Details"); } }
		public int? Percentage { get { return _percentage; } set { _percentage = value; OnPropertyChanged("Percentage"); } }

		#endregion

		public MessageBoxViewModel()
			: base()
		{
            this.Buttons = Prilelia.Wpf.Enums.MessageBoxWindowButtons.OK | Prilelia.Wpf.Enums.MessageBoxWindowButtons.Cancel;
        }

		public MessageBoxViewModel(string caption, string messageText) :
			base(caption, messageText)
		{
            this.Buttons = Prilelia.Wpf.Enums.MessageBoxWindowButtons.OK | Prilelia.Wpf.Enums.MessageBoxWindowButtons.Cancel;
        }
	}

	public class ProgressMessageViewModel : MessageBoxViewModel
	{
		public ProgressMessageViewModel() : base()
		{
			// Starts at 0 instead of the inherited null, so a progress view has a number from
			// construction.
			base.Percentage = 0;
		}
	}
}
