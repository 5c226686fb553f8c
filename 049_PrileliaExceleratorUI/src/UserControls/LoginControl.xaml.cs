/*
 * Hosts the login form. Once the dispatcher is idle, it assigns the supplied DataContext and
 * starts handling keys. When the context is a UserPasswordViewModel, SetDataContext copies its
 * password into the password box and hands it the fader storyboard. It also gives it callbacks to
 * read and write the password box, because a PasswordBox password is not a bindable property. The
 * company combo's items and selection are bound to Companies and SelectedCompany.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using Prilelia.Excelerator.UI.ViewModels;
using System.Windows.Threading;
using Prilelia.Wpf;

namespace Prilelia.Excelerator.UI.UserControls
{
	public partial class LoginControl : UserControl
	{
		public string HelpWebPage { get; set; }

		#region "Fields"
		UserPasswordViewModel _viewModel;
		#endregion

		public Func<Control> CreateCompanyCombo;
		public LoginControl( object dataContext )
		{
			InitializeComponent();
			Dispatcher.BeginInvoke(DispatcherPriority.ContextIdle, new Action(()=>
			{
				SetDataContext(dataContext);
				PreviewKeyDown += this.CatchControlKey;
			}));
		}

		public void SetDataContext(object context)
		{
			DataContext = context;
			this._viewModel = this.DataContext as UserPasswordViewModel;

			if (this._viewModel != null)
			{
				this.TxtPassword.Password = this._viewModel.Password;

				this._viewModel.FaderStoryboard = (System.Windows.Media.Animation.Storyboard)FindResource("FaderStoryboard");

				// A busy state set before the view was attached is applied again through
				// SetIsBusy, so that method runs for this view as well.
				if (this._viewModel.IsBusy == true)
				{
					this._viewModel.SetIsBusy(true);
				}

				this._viewModel.SetPassword = (pwd) =>
				{
					this.TxtPassword.Password = pwd;
				};

				this._viewModel.GetPassword = () =>
				{
					return this.TxtPassword.Password;
				};

				// Set focus          
				if (this._viewModel.NoUserNameAndPasswordInput == false)
				{
					this.TxtUserName.Focus();
				}
			}

			var companiesBinding = new Binding("Companies")
			{
				Mode = BindingMode.OneWay
			};

			var currentCompanyBinding = new Binding("SelectedCompany")
			{
				Mode = BindingMode.TwoWay,
			};

			// These bindings are set even when the context is not a UserPasswordViewModel; they
			// resolve against whatever object the DataContext holds.
			cmbCompany.SetBinding(ComboBox.SelectedItemProperty, currentCompanyBinding);
			cmbCompany.SetBinding(ComboBox.ItemsSourceProperty, companiesBinding);
		}

		private void CatchControlKey(object sender, KeyEventArgs e)
		{
			switch (e.Key)
			{
				case Key.Return:
					// Enter in the user name box moves focus to the password box; Enter anywhere
					// else is left to other handlers.
					if (e.OriginalSource.Equals(this.TxtUserName))
					{
						this.TxtPassword.Focus();
					}
					break;
				case Key.F1:
					// F1 opens the login help page.
					Utils.ShowHelpPage("https://help.vendor.example/articles/login-help");
					break;
			}
		}

		/// <summary>
		/// Serves both the text box and the password box; any other sender type is not handled.
		/// </summary>
		private void SelectAllTextOnGotFocus(object sender, RoutedEventArgs e)
		{
			if (sender is PasswordBox)
			{
				(sender as PasswordBox).SelectAll();
			}
			else
			{
				(sender as TextBox).SelectAll();
			}
		}
	}
}
