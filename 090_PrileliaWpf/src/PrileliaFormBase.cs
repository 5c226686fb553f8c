/*
 * Provides the borderless window shell the forms share: a transparent, non-resizable window with a
 * draggable header showing an icon and a caption, and a content area that subclasses fill by
 * overriding AddFormContent. The constructor binds the window size and its limits to Form*
 * properties of the DataContext and builds the visual tree through the virtual InitForm. Only
 * later, at ContextIdle priority, does it start listening for F1. Assigning ViewModel rebinds the
 * window and main grid to the model. Both F1 and the help button open the model's HelpPage or a
 * fixed default page.
 */
using C1.WPF;
using C1.WPF.Document;
using Prilelia.Wpf.CustomWindow;
using Prilelia.Wpf.Models;
using Prilelia.Wpf.ViewModels;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;

namespace Prilelia.Wpf
{
    public class PrileliaFormBase : EssentialWindow
    {
        private PrileliaBaseFormViewModel _prileliaBaseFormViewModel;
        Border _windowButtonsPlaceholder;
        private Grid _mainGrid;
        public PrileliaFormBase()
        {
            // These paths resolve against DataContext, so they have nothing to read until
            // SetViewModel supplies a model.
            var bindingHeight = new Binding("FormHeight");
            SetBinding(FrameworkElement.HeightProperty, bindingHeight);
            var bindingWidth = new Binding("FormWidth");
            SetBinding(FrameworkElement.WidthProperty, bindingWidth);
            var bindingMinHeight = new Binding("FormMinHeight");
            SetBinding(FrameworkElement.MinHeightProperty, bindingMinHeight);
            var bindingMinWidth = new Binding("FormMinWidth");
            SetBinding(FrameworkElement.MinWidthProperty, bindingMinWidth);
            var bindingMaxHeight = new Binding("FormMaxHeight");
            SetBinding(FrameworkElement.MaxHeightProperty, bindingMaxHeight);
            var bindingMaxWidth = new Binding("FormMaxWidth");
            SetBinding(FrameworkElement.MaxWidthProperty, bindingMaxWidth);
            // InitForm is virtual and runs here, before any derived constructor body, so overrides
            // see derived fields still at their defaults and ViewModel still null.
            InitForm();
            // Queued at ContextIdle, so the key handler is attached only after higher-priority
            // dispatcher work; until then F1 does nothing.
            Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.ContextIdle, new Action(() =>
            {
                KeyDown += CatchControlKey;
            }));

        }

        /// <summary>
        /// Handles only F1. It reads the window's DataContext, so with no model or a null HelpPage
        /// the default page opens.
        /// </summary>
        private void CatchControlKey(object sender, KeyEventArgs e)
        {
            var vm = this.DataContext as PrileliaBaseFormViewModel;

            if (e.Key == Key.F1)
            {
                if (vm != null && vm.HelpPage != null)
                {
                    ShowHelpPage(vm.HelpPage);
                }
                else
                {
                    ShowHelpPage("https://help.example/");
                }
            }
        }

        /// <summary>
        /// Builds Grid &gt; outer Border &gt; inner Border &gt; DockPanel. The menu bar is docked
        /// to the top and added first, so the content border added last fills the rest, and
        /// AddFormContent then fills that border.
        /// </summary>
        protected virtual void InitForm()
        {
            AllowsTransparency = true;
            ResizeMode = ResizeMode.NoResize;
            ShowActivated = true;
            MinimizeButtonState = WindowButtonState.None;
            MaximizeButtonState = WindowButtonState.None;
            this.Background = Brushes.Transparent;
            // A Binding with no path whose Source is ViewModel. That is null during construction,
            // which is why SetViewModel rebinds the grid.
            var gridBinding = new Binding();
            gridBinding.Source = ViewModel;
            _mainGrid = new Grid();
            _mainGrid.Name = "PrileliaFormBaseMainGrid";
            _mainGrid.SetBinding(FrameworkElement.DataContextProperty, gridBinding);
            Content = _mainGrid;
            var outerBorder = NewBorderWithStyle("FormBorderStyle");
            outerBorder.Name = "PrileliaMainGridOuterBorder";
            _mainGrid.Children.Add(outerBorder);
            var innerBorder = NewBorderWithStyle("FormInnerBorderStyle");
            innerBorder.Name = "PrileliaMainGridInnerBorder";
            outerBorder.Child = innerBorder;
            var dockpanel = new DockPanel() { Background = Brushes.Transparent };
            dockpanel.Name = "PrileliaMainGridDockPanel";
            innerBorder.Child = dockpanel;
            AddMenuBar(dockpanel);
            var contentBorder = NewBorderWithStyle("FormContentStyle");
            contentBorder.Name = "borderCustomDialog";
            dockpanel.Children.Add(contentBorder);
            AddFormContent(contentBorder);
        }

        protected virtual void AddFormContent(Border contentBorder)
        {
        }

        /// <summary>
        /// The header border moves the window when dragged with the left button. It holds the icon
        /// and Caption text on the left and the window buttons placeholder on the right.
        /// </summary>
        private void AddMenuBar(DockPanel dockpanel)
        {
            var topstack = NewBorderWithStyle("FormMenuStyle");
            topstack.Name = "FormMenuBar";
            DockPanel.SetDock(topstack, Dock.Top);
            topstack.MouseMove += Header_MouseMove;
            dockpanel.Children.Add(topstack);
            var controlContainer = new Grid();
            controlContainer.HorizontalAlignment = HorizontalAlignment.Stretch;
            controlContainer.VerticalAlignment = VerticalAlignment.Top;
            topstack.Child = controlContainer;
            var svLogo = new StackPanel() { Orientation = Orientation.Horizontal };
            controlContainer.Children.Add(svLogo);

            var txtMessageBoxCaption = new TextBlock();
            txtMessageBoxCaption.SetBinding(TextBlock.TextProperty, new Binding("Caption"));
            txtMessageBoxCaption.SetResourceReference(FrameworkElement.StyleProperty, "FormMenuTextStyle");
            txtMessageBoxCaption.VerticalAlignment = VerticalAlignment.Center;
            txtMessageBoxCaption.Height = Double.NaN;
            // Keeps the caption to one line, cut at a word with an ellipsis when too long.
            txtMessageBoxCaption.TextTrimming = TextTrimming.WordEllipsis;
            txtMessageBoxCaption.TextWrapping = TextWrapping.NoWrap;
            txtMessageBoxCaption.Padding = new Thickness(4, 6, 0, 6);
            svLogo.Children.Add(new PrileliaIcon());
            svLogo.Children.Add(txtMessageBoxCaption);

            var windowButtonsPlaceholder = GetWindowButtonsPlaceholder();
            windowButtonsPlaceholder.HorizontalAlignment = HorizontalAlignment.Right;
            windowButtonsPlaceholder.VerticalAlignment = VerticalAlignment.Top;
            // GetWindowButtonsPlaceholder returns one cached Border, so this adds the same
            // instance that was aligned above.
            controlContainer.Children.Add(GetWindowButtonsPlaceholder());
        }

        /// <summary>
        /// SetResourceReference resolves the style as a dynamic resource, so a border created
        /// before its style is in scope still picks it up later.
        /// </summary>
        protected Border NewBorderWithStyle(string styleName)
        {
            var borderStyle = new Border();
            borderStyle.SetResourceReference(FrameworkElement.StyleProperty, styleName);
            return borderStyle;
        }

        /// <summary>
        /// Creates the Border on first call and returns that same instance on every later call.
        /// </summary>
        protected override Decorator GetWindowButtonsPlaceholder()
        {
            if (_windowButtonsPlaceholder == null)
            {
                _windowButtonsPlaceholder = new Border();
            }
            return _windowButtonsPlaceholder;
        }
        private void Header_MouseMove(object sender, MouseEventArgs e)
        {
            if (e.LeftButton == MouseButtonState.Pressed)
            {
                if (e.LeftButton == MouseButtonState.Pressed)
                {
                    DragMove();
                }
            }
        }

        #region ViewModel
        public PrileliaBaseFormViewModel ViewModel
        {
            get => _prileliaBaseFormViewModel;
            set
            {
                // Rejects null with ArgumentNullException before SetViewModel runs, so overrides
                // always receive a non-null model through this setter.
                _prileliaBaseFormViewModel = value ?? throw new ArgumentNullException("value");
                SetViewModel(value);
            }
        }
        protected virtual void SetViewModel(PrileliaBaseFormViewModel viewModel)
        {
            if (viewModel != null)
            {
                // Binding the window itself also feeds the size bindings set in the constructor;
                // the main grid's binding serves the caption and the content.
                SetBinding(FrameworkElement.DataContextProperty, new Binding() { Source = viewModel });
                _mainGrid.SetBinding(FrameworkElement.DataContextProperty, new Binding() { Source = viewModel });
            }
        }
        #endregion

        protected override void OnButtonHelp_Click(object sender, RoutedEventArgs e)
        {
            // Makes the same choice as the F1 handler: the model's HelpPage when present,
            // otherwise the default page.
            var vm = this.DataContext as PrileliaBaseFormViewModel;
            if (vm != null && vm.HelpPage != null)
            {
                ShowHelpPage(vm.HelpPage);
            }
            else
            {
                ShowHelpPage("https://help.example/");
            }
        }

        /// <summary>
        /// Virtual so that a form can open help another way; the base passes the page to
        /// Utils.ShowHelpPage.
        /// </summary>
        protected virtual void ShowHelpPage(string helpPage)
        {
            Utils.ShowHelpPage(helpPage);
        }
    }
}
