/*
 * Adds the heading, icon, description and footer values a dialog binds to, plus a
 * TextContentMaxWidth derived from FormMaxWidth. The parameterless constructor sets FormMaxWidth
 * to 600 and subscribes to its changes. On each change it re-raises PropertyChanged for
 * TextContentMaxWidth, so bindings on the derived width refresh.
 */
using Prilelia.Wpf.Enums;

namespace Prilelia.Wpf.ViewModels
{
	/// <summary>
	/// PrileliaDialogViewModel is the base dialog class that is used by the other dialogs
	/// The DialogHeading and DialogBody usercontrol is used for the Header and Content Body
	/// </summary>
	public class PrileliaDialogViewModel : PrileliaButtonFormViewModel
	{

		#region  Private Fields

		private string _header;
		private MessageBoxWindowIcons? _headerIcon;
		private string _description;
		private string _footerText;
		private MessageBoxWindowIcons? _footerIcon;
		#endregion

		#region  Public Properties

		public string Header
		{
			get
			{
				return _header;
			}
			set
			{
				_header = value;
				OnPropertyChanged("Header");
			}
		}
		public MessageBoxWindowIcons? HeaderIcon
		{
			get
			{
				return _headerIcon;
			}
			set
			{
				_headerIcon = value;
				OnPropertyChanged("HeaderIcon");
			}
		}

		public string Description
		{
			get
			{
				return _description;
			}
			set
			{
				_description = value;
				OnPropertyChanged("Description");
			}
		}
		public string FooterText
		{
			get
			{
				return _footerText;
			}
		}
		public MessageBoxWindowIcons? FooterIcon
		{
			get
			{
				return _footerIcon;
			}
			set
			{
				this.SetPropertyValue(value, ref _footerIcon, "FooterIcon");
			}
		}

		#endregion

		public PrileliaDialogViewModel(string caption, string messageText) : this()
		{
			this.Caption = caption;
			// Writes the field directly, so no Description change notification is raised here.
			_description = messageText;
		}
		public PrileliaDialogViewModel() : base()
		{
			this.FormMaxWidth = 600;
			// TextContentMaxWidth has no backing field, so without this handler its bindings would
			// not learn of FormMaxWidth changes.
			Prilelia.Wpf.Core.PropertyChangedSubscription.Create(this, "FormMaxWidth", ((sender, e) =>
			{
				this.RaisePropertyChanged(Prilelia.Wpf.Core.PropertyChangedEventArgsCache.Instance.Get("TextContentMaxWidth"));
			}));
		}

		#region  Custom Properties
		public double TextContentMaxWidth
		{
			get
			{
				// Always 50 less than FormMaxWidth: with the constructor's 600 it is 550.
				return this.FormMaxWidth - 50;
			}
		} 
		#endregion
	}
}
