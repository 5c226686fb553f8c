/*
 * Holds a dialog's button-panel state: captions, tooltips, a flags value naming the offered
 * buttons, and four commands that all run the same click logic. A view binds each button's Command
 * with the Button itself as parameter. On a click, the command calls the owner's
 * ButtonClickHandler, derives Result from the button's Name, asks BeforeCloseWindow whether to
 * stay open, and otherwise calls CloseWindow.
 */
using System;

namespace Prilelia.Wpf.ViewModels
{
	#region  PrileliaButtonFormViewModel 

	public class PrileliaButtonFormViewModel : PrileliaBaseFormViewModel
	{
		#region  Private Fields

		/// <summary>
		/// Each starts as an identical default command built in the constructor; the public setters
		/// can replace any of them.
		/// </summary>
		private Prilelia.Wpf.Async.IPrileliaCommand _okCommand;
		private Prilelia.Wpf.Async.IPrileliaCommand _cancelCommand;
		private Prilelia.Wpf.Async.IPrileliaCommand _yesCommand;
		private Prilelia.Wpf.Async.IPrileliaCommand _noCommand;
		/// <summary>
		/// Captions and tooltips default to the plain button words; WarningHandlingViewModel, for
		/// example, replaces the OK ones.
		/// </summary>
		private string _okButtonCaption = "OK";
		private string _okButtonTooltip = "OK";
		private string _CancelButtonCaption = "Cancel";
		private string _CancelButtonTooltip = "Cancel";
		private string _YesButtonCaption = "Yes";
		private string _YesButtonTooltip = "Yes";
		private string _NoButtonCaption = "No";
		private string _NoButtonTooltip = "No";
		/// <summary>
		/// None from the constructor until a click sets it from the clicked button's Name.
		/// </summary>
		private Prilelia.Wpf.Enums.MessageBoxWindowResult _result;
		private Prilelia.Wpf.Enums.MessageBoxWindowButtons _buttons;
		private bool _isDialog;

		#endregion


		#region  Constructors

		public PrileliaButtonFormViewModel()
		{
			Result = Prilelia.Wpf.Enums.MessageBoxWindowResult.None;
			IsDialog = true;
			Buttons = Prilelia.Wpf.Enums.MessageBoxWindowButtons.OK | Prilelia.Wpf.Enums.MessageBoxWindowButtons.Cancel;
			// A no-op default, so the close step has something to call before the owner assigns
			// its own action.
			CloseWindow = () => { };//do nothing
									   //Create Commands And ButtonClickHanlder
			this.CreateDefaultCommand(ref _cancelCommand);
			this.CreateDefaultCommand(ref _noCommand);
			this.CreateDefaultCommand(ref _yesCommand);
			this.CreateDefaultCommand(ref _okCommand);
		}

		#endregion


		#region  Public Properties

		/// <summary>
		/// Called first on every click, before Result is updated, so it still sees the previous
		/// Result.
		/// </summary>
		public Action<System.Windows.Controls.Button> ButtonClickHandler { get; set; }
		public Action CloseWindow { get; set; }

		public Prilelia.Wpf.Enums.MessageBoxWindowResult Result
		{
			get
			{
				return _result;
			}
			set
			{
				this.SetPropertyValue(value, ref _result, "Result");
			}
		}

		/// <summary>
		/// Runs after Result is set on each click; an override sets cancel to true to keep the
		/// window open.
		/// </summary>
		protected virtual void BeforeCloseWindow(ref bool cancel) { }

		#endregion


		#region  Private Methods

		private void CreateDefaultCommand(ref Prilelia.Wpf.Async.IPrileliaCommand command)
		{
			// The command parameter must be the clicked Button, since it is cast directly and
			// SetButtonResult reads its Name.
			command = new RelayCommand((obj) =>
			{
				//Fire the Click Event on the owner of the ViewMOdel
				if (this.ButtonClickHandler != null)
				{
					this.ButtonClickHandler((System.Windows.Controls.Button)obj);
				}

				//Set the method Result
				this.SetButtonResult((System.Windows.Controls.Button)obj);
				// Starts false, so the window closes unless an override of BeforeCloseWindow sets
				// it.
				bool cancelClose = false;
				this.BeforeCloseWindow(ref cancelClose);
				if (!cancelClose)
				{
					//Tell the owner to Close itself
					if (this.CloseWindow != null)
						this.CloseWindow();
				}

			});
		}

		#endregion


		#region  Protected Methods

		/// <summary>
		/// Maps by the button's Name, not by which command ran: a button named btnYes bound to
		/// OKCommand still gives Yes, and any name outside the four gives None.
		/// </summary>
		protected virtual void SetButtonResult(System.Windows.Controls.Button button)
		{
			if (button.Name == "btnOK")
			{
				this.Result = Prilelia.Wpf.Enums.MessageBoxWindowResult.OK;
			}
			else if (button.Name == "btnYes")
			{
				this.Result = Prilelia.Wpf.Enums.MessageBoxWindowResult.Yes;
			}
			else if (button.Name == "btnNo")
			{
				this.Result = Prilelia.Wpf.Enums.MessageBoxWindowResult.No;
			}
			else if (button.Name == "btnCancel")
			{
				this.Result = Prilelia.Wpf.Enums.MessageBoxWindowResult.Cancel;
			}
			else
			{
				this.Result = Prilelia.Wpf.Enums.MessageBoxWindowResult.None;
			}
		}

		#endregion


		#region  ButtonPanelViewModel

		/// <summary>
		/// Flags combined with |, as in the constructor's OK | Cancel default.
		/// </summary>
		public Prilelia.Wpf.Enums.MessageBoxWindowButtons Buttons
		{
			get
			{
				return _buttons;
			}
			set
			{
				this.SetPropertyValue(value, ref _buttons, "Buttons");
			}
		}
		public bool IsDialog
		{
			get
			{
				return _isDialog;
			}
			set
			{
				this.SetPropertyValue(value, ref _isDialog, "IsDialog");
			}
		}

		#region  OK

		public string OKButtonCaption
		{
			get
			{
				return _okButtonCaption;
			}
			set
			{
				this.SetPropertyValue(value, ref _okButtonCaption, "OKButtonCaption");
			}
		}

		/// <summary>
		/// A replacement command does not run the default click logic, so Result and CloseWindow
		/// are handled only if it does so itself.
		/// </summary>
		public Prilelia.Wpf.Async.IPrileliaCommand OKCommand
		{
			get
			{
				return _okCommand;
			}
			set
			{
				this.SetPropertyValue(value, ref _okCommand, "OKCommand");
			}
		}
		public string OKButtonTooltip
		{
			get { return _okButtonTooltip; }
			set { this.SetPropertyValue(value, ref _okButtonTooltip, "OKButtonTooltip"); }
		}

		#endregion
		#region  Cancel

		public Prilelia.Wpf.Async.IPrileliaCommand CancelCommand
		{
			get
			{
				return _cancelCommand;
			}
			set
			{
				this.SetPropertyValue(value, ref _cancelCommand, "CancelCommand");
			}
		}
		public string CancelButtonCaption
		{
			get
			{
				return _CancelButtonCaption;
			}
			set
			{
				this.SetPropertyValue(value, ref _CancelButtonCaption, "CancelButtonCaption");
			}
		}
		public string CancelButtonTooltip
		{
			get { return _CancelButtonTooltip; }
			set { this.SetPropertyValue(value, ref _CancelButtonTooltip, "CancelButtonTooltip"); }
		}
		#endregion
		#region  Yes

		public Prilelia.Wpf.Async.IPrileliaCommand YesCommand
		{
			get
			{
				return _yesCommand;
			}
			set
			{
				this.SetPropertyValue(value, ref _yesCommand, "YesCommand");
			}
		}

		public string YesButtonCaption
		{
			get
			{
				return _YesButtonCaption;
			}
			set
			{
				this.SetPropertyValue(value, ref _YesButtonCaption, "YesButtonCaption");
			}
		}
		public string YesButtonTooltip
		{
			get { return _YesButtonTooltip; }
			set { this.SetPropertyValue(value, ref _YesButtonTooltip, "YesButtonTooltip"); }
		} 
		#endregion
		#region  No

		public Prilelia.Wpf.Async.IPrileliaCommand NoCommand
		{
			get
			{
				return _noCommand;
			}
			set
			{
				this.SetPropertyValue(value, ref _noCommand, "NoCommand");
			}
		}

		public string NoButtonCaption
		{
			get
			{
				return _NoButtonCaption;
			}
			set
			{
				this.SetPropertyValue(value, ref _NoButtonCaption, "NoButtonCaption");
			}
		}
		public string NoButtonTooltip
		{
			get { return _NoButtonTooltip; }
			set { this.SetPropertyValue(value, ref _NoButtonTooltip, "NoButtonTooltip"); }
		}

		#endregion

		#endregion

	}
	#endregion

}
