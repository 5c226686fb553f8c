/*
 * Dialog hosting a BrowseControl: callers set the fields, filter text and size, pass item sources
 * to SetDataSource, then call Display to show it modally. OK through the command, the OK button or
 * the control's close handler all run OnOKSelected. That method picks the highlighted record when
 * multi-selection is off and marks the form accepted, which IsOK reports afterwards. Validity
 * reported by the control drives whether the OK command can run.
 */
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows.Controls;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI;
using Prilelia.Excelerator.UI.UserControls;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf;

namespace Prilelia.Excelerator.UI.BrowseCore
{
    public class BrowseForm : ValidationFormWithAsync<BrowseControl>, IBrowseForm
    {
        private bool _isOk;

        /// <summary>
        /// Only positive size overrides are applied; zero or less leaves the window's own size.
        /// </summary>
        public int OverrideWidth { get; set; } = 600;

        /// <summary>
        /// -1 means no row is preselected when Display runs.
        /// </summary>
        public int SelectedIndex { get; set; } = -1;

        public int OverrideHeight { get; set; } = 500;

        public BrowseForm()
        {
            // The view model's OK action calls back into ActionOnOk, which runs OnOKSelected.
            var model = new BrowseFormViewModel(this.ActionOnOk);
            model.Caption = "Browse Data";
            model.Buttons = Prilelia.Wpf.Enums.MessageBoxWindowButtons.OKCancel;

            this.ViewModel = model;
            this.ViewModel.FormMaxHeight = 700;
        }

        private void ActionOnOk(ValidationViewModel obj)
        {
            this.OnOKSelected();
        }

        protected BrowseControl BrowseControl => UserControlToShow;

        protected override void InitForm()
        {
            base.InitForm();

            // Limits width to 90% of the primary screen's working area, so a 1920-wide area allows
            // 1728.
            this.MaxWidth = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width * 0.9;

            // Closing from the control counts as accepting: OnExit marks OK and selects before
            // closing.
            this.BrowseControl.CloseHandler = OnExit;
        }

        public string FilterTextSearch { get; set; }

        public IEnumerable<ExtendedBrowseFieldMetadata> FieldsToShow { get; set; }

        private void SetSize()
        {
            if (OverrideHeight > 0) this.Height = OverrideHeight;
            if (OverrideWidth > 0) this.Width = OverrideWidth;
        }

        public void DisplayNoData()
        {
            CustomMessage.ShowMessage("No data is available", "No data...",
                    System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1);
        }

        public void DisplayError(string errorMessage, string title)
        {
            CustomMessage.ShowMessage(errorMessage, title, System.Windows.Forms.MessageBoxIcon.Exclamation, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxDefaultButton.Button1);
        }

        public bool IsMultiSelectionAllowed
        {
            get => this.BrowseControl.IsMultiSelectionAllowed;
            set => this.BrowseControl.IsMultiSelectionAllowed = value;
        }


        /// <summary>
        /// The height override is capped at 600, so 800 becomes 600, and the cap is written back to
        /// OverrideHeight. ShowDialog blocks until the form closes.
        /// </summary>
        public void Display()
        {
            if (SelectedIndex >= 0)
            {
                this.BrowseControl.grdSource.SelectedIndex = SelectedIndex;
            }
            this.BrowseControl.FieldList = this.FieldsToShow;
            this.ViewModel.Caption = this.Title;

            if (OverrideHeight > 0)
            {
                this.OverrideHeight = this.OverrideHeight > 600 ? 600 : this.OverrideHeight;
                this.BrowseControl.MaxHeight = this.OverrideHeight;
            }

            this.ShowDialog();
        }

        /// <summary>
        /// The single-source overloads wrap the item in a one-element list and delegate to the list
        /// version.
        /// </summary>
        public void SetDataSource<T>(ItemSource<T> item)
        {
            var itemList = new List<IItemSource>();
            itemList.Add(item);
            this.SetDataSource(itemList);
        }
        public void SetDataSource(IItemSource item)
        {
            var itemList = new List<IItemSource>();
            itemList.Add(item);
            this.SetDataSource(itemList);
        }

        /// <summary>
        /// Clears the sources and refreshes the grid before assigning the new ones, then copies in
        /// the filter text and caption. Every call subscribes another handler that copies the
        /// control's validity into the OK command.
        /// </summary>
        public void SetDataSource(List<IItemSource> items)
        {
            this.BrowseControl.ItemSources = null;
            this.BrowseControl.grdSource.Refresh(false, true, true, true, true);
            this.BrowseControl.ItemSources = items;
            this.BrowseControl.filterTextBox.Text = this.FilterTextSearch;
            this.ViewModel.Caption = this.BrowseTitle;

            this.BrowseControl.CanExecuteOk += (valid) =>
            {
                (this.ViewModel as BrowseFormViewModel).IsValid = valid;
                (this.ViewModel as BrowseFormViewModel).OKCommand.RaiseCanExecuteChanged();
            };
        }

        private string BrowseTitle { get; set; }

        public bool IsOK => this._isOk;

        /// <summary>
        /// Only btnOK selects and accepts; any other button closes without changing IsOK.
        /// </summary>
        protected override void OnButtonClick(Button sender)
        {
            if (sender.Name == "btnOK")
            {
                this.OnOKSelected();

                this._isOk = true;
            }
            this.Close();
        }

        private void OnExit(bool value)
        {
            this._isOk = true;
            this.OnOKSelected();
            this.Close();
        }

        /// <summary>
        /// Virtual so that DownloadForm can save settings before the selection is taken.
        /// </summary>
        protected virtual void OnOKSelected()
        {
            if (!this.BrowseControl.IsMultiSelectionAllowed)
            {
                this.BrowseControl.SelectSingleRecord();
            }

            _isOk = true;
        }

        public void RefreshData<T>(IItemSource item)
        {
            this.BrowseControl.RefreshData(item);
        }
    }
}
