/*
 * View model for a warning dialog, with a Warning header icon, OK relabelled Continue, and a list
 * of options with a selected index. It also holds flags for applying the choice to this warning
 * type or ignoring all warnings. Turning IgnoreAllWarnings on disables the apply-to-this-type
 * option.
 */
using System.Collections.ObjectModel;

namespace Prilelia.Wpf.ViewModels
{
	public class WarningHandlingViewModel : PrileliaDialogViewModel
	{
		#region fields
		int _selectedIndex;
		bool _applyToAllThisType;
		bool _ignoreAllWarnings;
		/// <summary>
		/// Both start true, so the apply-to-this-type option is shown and enabled until changed.
		/// </summary>
		bool _IsApplyToAllThisTypeEnabled = true;
		bool _IsApplyToAllThisTypeVisible = true;
		bool _showGlobalIgnore;
		#endregion

		public WarningHandlingViewModel()
		{
			base.HeaderIcon = Enums.MessageBoxWindowIcons.Warning;
			base.Buttons = Enums.MessageBoxWindowButtons.OK | Enums.MessageBoxWindowButtons.Cancel;
			base.OKButtonCaption = "Continue";
			base.OKButtonTooltip = "Press OK to continue...";
		}

		public bool ShowGlobalIgnore
		{
			get
			{
				return _showGlobalIgnore;
			}
			set
			{
				_showGlobalIgnore = value;
				base.OnPropertyChanged("ShowGlobalIgnore");
			}
		}
		/// <summary>
		/// Null until assigned, and setting it raises no change notification.
		/// </summary>
		public ObservableCollection<WarningOptionViewModel> OptionList { get; set; }

		public int SelectedIndex
		{
			get
			{
				return _selectedIndex;
			}
			set
			{
				_selectedIndex = value;
				base.OnPropertyChanged("SelectedIndex");
			}
		}

		/// <summary>
		/// The wording depends on the option count: two or more options give the first text, while
		/// null, empty or a single option give the second. It is computed on every read.
		/// </summary>
		public string IgnoreThisWarningText
		{
			get
			{
				if (this.OptionList != null && this.OptionList.Count > 1)
					return "Always do this for this warning";
				else
					return "Always ignore this type of warning";
			}
		}

		public bool ApplyToAllThisType
		{
			get
			{
				return _applyToAllThisType;
			}
			set
			{
				// Guarded, so assigning the same value raises no event.
				if (value != _applyToAllThisType)
				{
					_applyToAllThisType = value;
					base.OnPropertyChanged("ApplyToAllThisType");
				}

			}
		}

		public bool IsApplyToAllThisTypeEnabled
		{
			get
			{
				return _IsApplyToAllThisTypeEnabled;
			}
			set
			{
				if (value != _IsApplyToAllThisTypeEnabled)
				{
					_IsApplyToAllThisTypeEnabled = value;
					base.OnPropertyChanged("IsApplyToAllThisTypeEnabled");
				}
			}
		}
		public bool IsApplyToAllThisTypeVisible
		{
			get
			{
				return _IsApplyToAllThisTypeVisible;
			}
			set
			{
				if (value != _IsApplyToAllThisTypeVisible)
				{
					_IsApplyToAllThisTypeVisible = value;
					base.OnPropertyChanged("IsApplyToAllThisTypeVisible");
				}
			}
		}
		public bool IgnoreAllWarnings
		{
			get
			{
				return _ignoreAllWarnings;
			}
			set
			{
				if (value != _ignoreAllWarnings)
				{
					// Updated before the field: setting true disables the apply-to-this-type
					// option and false re-enables it, while ApplyToAllThisType keeps its current
					// value.
					this.IsApplyToAllThisTypeEnabled = !value;
					_ignoreAllWarnings = value;
					base.OnPropertyChanged("IgnoreAllWarnings");
				}
			}
		}
	}
}
