/*
 * Browse window that hosts an AdvBrowseControl over a BasicBrowseViewModel. It restores the
 * window's position when it loads and saves it again on close if the window was moved.
 * SetViewModel checks the view model type, shares it with the control and forwards its property
 * changes to the control's grid. InitForm caps the window size to the primary screen's working
 * area and adds an optional top-bar element supplied by subclasses. The help button falls back to
 * a fixed help page when the view model gives none.
 */
using Prilelia.Excelerator.UI.UserControls;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Wpf;
using Prilelia.Wpf.ViewModels;
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace Prilelia.Excelerator.UI.Views
{
    public class AdvBrowseForm : ValidationFormWithAsync<AdvBrowseControl>
    {
        /// <summary>
        /// Set between the cancelled first close and the second close, so the second pass goes
        /// straight to base.OnClosing.
        /// </summary>
        private bool positionSaved;

        public AdvBrowseForm()
            : base()
        {

            this.Loaded += LoadedHandler;

        }

        /// <summary>
        /// Runs once the window is loaded. It awaits the stored position, lets the view model fit
        /// it to the window size, then switches to manual placement and applies the view model's
        /// Left and Top.
        /// </summary>
        private async void LoadedHandler(object sender, RoutedEventArgs e)
        {
            var vm = this.VMAsType<BasicBrowseViewModel>();
            var position = await vm.GetPositionSettings();
            vm.MoveIntoView(Height, Width, Left, Top);
            vm.MoveIntoView(Height, Width, 0, 0);
            WindowStartupLocation = System.Windows.WindowStartupLocation.Manual;
            this.Left = vm.LeftFormPosition;
            this.Top = vm.TopFormPosition;
        }

        /// <summary>
        /// When the position must be saved, the close is cancelled, the save is awaited, and the
        /// window is closed again so base.OnClosing runs on that second close.
        /// </summary>
        protected override async void OnClosing(CancelEventArgs e)
        {
            var vm = this.VMAsType<BasicBrowseViewModel>();

            // Saves only when the window now sits somewhere other than the stored position, for
            // example a stored Top of 100 and a current Top of 120.
            if (!positionSaved && (vm.TopFormPosition != Top || vm.LeftFormPosition != Left))
            {
                // This must be set before the await, because the close decision is read when this
                // async void method returns at its first await.
                e.Cancel = true;
                await ((BasicBrowseViewModel)DataContext).SavePositionSettings(Left, Top);
                positionSaved = true;
                Close();
                return;
            }
            base.OnClosing(e);
            positionSaved = false;
        }

        private void FormLocationChanged(object sender, EventArgs e)
        {
        }

        private void CustomPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            this.UserControlToShow.SetSourceGrid(sender, e);
        }

        /// <summary>
        /// Subclasses return an element to place at row 0, column 0 of the top bar; null adds
        /// nothing.
        /// </summary>
        protected virtual FrameworkElement ContentTopBarLeft()
        {
            return null;
        }

        protected override void OnButtonHelp_Click(object sender, RoutedEventArgs e)

        {

            string helpPage = BrowseVM(ViewModel).HelpPage;

            if (string.IsNullOrWhiteSpace(helpPage))

            {

                const string DefaultHelpPath =

                    "https://help.example/articles/#!sage-200-excelerator-online-help-publication/browse-download-sage-data";

                helpPage = DefaultHelpPath;

            }

            ShowHelpPage(helpPage);

        }



        protected override void InitForm()
        {
            base.InitForm();
            this.MaxWidth = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width;
            this.MaxHeight = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height;
            this.UserControlToShow.GrdSource.Focus();
            FrameworkElement topBarLeft = ContentTopBarLeft();
            if (topBarLeft != null)
            {
                Grid.SetRow(topBarLeft, 0);
                Grid.SetColumn(topBarLeft, 0);
                this.UserControlToShow.grdTopBar.Children.Add(topBarLeft);
            }
        }

        protected BasicBrowseViewModel BrowseVM(PrileliaBaseFormViewModel viewModel)
        {
            BasicBrowseViewModel vm = viewModel as BasicBrowseViewModel;
            // A null view model also fails this test, so it throws InvalidCastException as well.
            if (!(viewModel is BasicBrowseViewModel))
            {
                throw new InvalidCastException("BrowseVM called with viewmodel of wrong type");
            }

            return vm;
        }

        protected override void SetViewModel(PrileliaBaseFormViewModel viewModel)
        {
            if (viewModel == null)
            {
                throw new NullReferenceException("The viewmodel is null");
            }
            base.SetViewModel(viewModel);

            if (BrowseVM(viewModel).HideFormWhenFirstLoading)
            {
                // The form's enabled state follows MainDisplayVisible on its data context.
                var dataBinding = new Binding("MainDisplayVisible");
                this.SetBinding(IsEnabledProperty, dataBinding);
            }

            UserControlToShow.DataContext = viewModel;
            this.BrowseVM(ViewModel).PropertyChanged += CustomPropertyChanged;

        }

        protected override StackPanel CreateButtonLeftSide()
        {
            var result = new StackPanel();

            var resultText = new TextBlock();
            var resultDataBinding = new Binding("ResultText");
            resultText.SetBinding(TextBlock.TextProperty, resultDataBinding);
            result.Children.Add(resultText);
            return result;
        }
    }
}
