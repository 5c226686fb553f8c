/*
 * Dialog that wraps an AdvBrowseControl and wires it to a BasicBrowseViewModel. SetViewModel
 * rejects null or non-browse view models, hands the view model to the control and listens for its
 * property changes. A ShowBrowseContent change swaps in a browse panel with either column filters
 * or a full-text filter. InitForm caps the window at the primary screen's working area and focuses
 * the grid host, and the left side of the button bar shows the view model's ResultText.
 */
using Prilelia.Excelerator.UI.UserControls;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf;
using Prilelia.Wpf.ViewModels;
using System;
using System.ComponentModel;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Forms;
using Binding = System.Windows.Data.Binding;
using CUtils = Prilelia.Wpf.Utils;


namespace Prilelia.Excelerator.UI.Views
{
    public class BrowseForm : ValidationFormWithAsync<AdvBrowseControl>
    {
        public BrowseForm()
        {

        }

        private void CustomPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Only ShowBrowseContent is acted on; every other property change passes through
            // unhandled.
            switch (e.PropertyName)
            {
                case "ShowBrowseContent":
                    BrowseSelect browsePanel;
                    if ((sender as BasicBrowseViewModel).ShowColumnFilters)
                    {
                        browsePanel = new BrowseSelectWithColumnFilter();
                    }
                    else
                    {
                        browsePanel = new BrowseSelectWithFullFilter();
                    }
                    // A new panel is built on each ShowBrowseContent change, replacing the earlier
                    // content, and it gets the same view model so its bindings resolve.
                    UserControlToShow.GrdSource.Content = browsePanel;
                    browsePanel.DataContext = ViewModel;

                    break;
            }
        }

        protected override void OnButtonHelp_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            string helpPage = "https://help.example/articles/#!sage-200-excelerator-online-help-publication/browse-download-sage-data";
            ShowHelpPage(helpPage);
        }

        protected override void ShowHelpPage(string helpPage)
        {
            helpPage = "https://help.example/articles/#!sage-200-excelerator-online-help-publication/browse-download-sage-data";
            CUtils.ShowHelpPage(helpPage);
        }

        protected override void InitForm()
        {
            base.InitForm();
            // Screen is the Windows Forms class, so the limits come from the primary monitor's
            // working area, which excludes the taskbar.
            this.MaxWidth = Screen.PrimaryScreen.WorkingArea.Width;
            this.MaxHeight = Screen.PrimaryScreen.WorkingArea.Height;

            UserControlToShow.GrdSource.Focus();
        }

        protected BasicBrowseViewModel BrowseVM(PrileliaBaseFormViewModel viewModel)
        {
            BasicBrowseViewModel basicBrowseVm = viewModel as BasicBrowseViewModel;
            // The type test stands apart from the as-cast so that a wrong type fails with
            // InvalidCastException instead of returning null.
            if (!(viewModel is BasicBrowseViewModel))
            {
                throw new InvalidCastException("BrowseVM called with viewmodel of wrong type");
            }
            return basicBrowseVm;
        }

        protected override void SetViewModel(PrileliaBaseFormViewModel viewModel)
        {
            if (viewModel == null)
            {
                throw new NullReferenceException("The viewmodel is null");
            }
            base.SetViewModel(viewModel);
            // When the form should stay hidden on first load, IsEnabled follows MainDisplayVisible
            // through a path binding resolved against the form's DataContext.
            if (BrowseVM(viewModel).HideFormWhenFirstLoading)
            {
                Binding bindVisible = new Binding("MainDisplayVisible");
                this.SetBinding(IsEnabledProperty, bindVisible);
            }
            // The control gets the view model as its DataContext, and the subscription that
            // follows routes ShowBrowseContent changes to CustomPropertyChanged.
            UserControlToShow.DataContext = viewModel;
            ((Prilelia.Wpf.Models.BaseViewModel)BrowseVM(ViewModel)).PropertyChanged += CustomPropertyChanged;
        }


        public void DisplayError(string errorMessage, string title)
        {
            // Shows an exclamation box with a single OK button, which is also the default button.
            CustomMessage.ShowMessage(errorMessage, title, MessageBoxIcon.Exclamation, MessageBoxButtons.OK,
                MessageBoxDefaultButton.Button1);
        }

        protected override StackPanel CreateButtonLeftSide()
        {
            StackPanel spLeft = new StackPanel();
            TextBlock txtDisplay = new TextBlock();

            // The path is resolved against the text block's inherited DataContext, so ResultText
            // comes from whatever object the form is bound to.
            Binding bind = new Binding("ResultText");
            txtDisplay.SetBinding(TextBlock.TextProperty, bind);
            spLeft.Children.Add(txtDisplay);

            return spLeft;
        }


    }
}
