/*
 * Provides an abstract dialog window whose body is a three-row grid: content supplied by a
 * subclass, a row of OK/Yes/No/Cancel buttons, and an optional footer. The base constructor calls
 * InitForm, which reaches AddFormContent here. That method builds the grid, creates the buttons
 * through CreateContentComponents and then places each piece in the next free row. The view model
 * arrives afterwards through the ViewModel setter. SetViewModel then rebinds the grid, shows only
 * the buttons the model's flags ask for, and gives the model delegates to close the window and to
 * report clicks. ShowDialog returns the model's Result once the window closes.
 */
using C1.WPF;
using Prilelia.Wpf.Core;
using Prilelia.Wpf.CustomWindow;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.Models;
using Prilelia.Wpf.Themes.Extensions;
using Prilelia.Wpf.ViewModels;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Markup;
using System.Windows.Media;

namespace Prilelia.Wpf
{
    /// <summary>
    /// a PRILELIA PRILELIA form
    /// </summary>
    public abstract class PrileliaButtonForm : PrileliaFormBase
    {
        /// <summary>
        /// The this() call runs the whole base construction, including InitForm and the layout,
        /// before ViewModel is assigned, so SetViewModel finds ButtonFormGrid and the buttons
        /// already built.
        /// </summary>
        public PrileliaButtonForm(PrileliaButtonFormViewModel vm) : this()
        {
            ViewModel = vm;
        }
        public PrileliaButtonForm() : base()
        {
        }

        protected abstract FrameworkElement CreateButtonFormContent();

        /// <summary>
        /// Runs from the base constructor. base.InitForm builds the layout first, and
        /// WidthAndHeight sizing then lets the window take the size of that layout.
        /// </summary>
        protected override void InitForm()
        {
            base.InitForm();
            Background = Brushes.Transparent;
            SizeToContent = SizeToContent.WidthAndHeight;
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
           
        }
        /// <summary>
        /// Pattern-matches the model to T and throws InvalidCastException for any other type; a
        /// null model also throws, since null never matches the pattern.
        /// </summary>
        protected T VMAsType<T>(PrileliaBaseFormViewModel viewModel) where T : PrileliaBaseFormViewModel
        {
            if (viewModel is T vm)
            {
                return vm;
            }
            else
            {
                throw new InvalidCastException($"{GetType().Name}.VMAsType called with viewmodel of wrong type");
            }
        }
        public T VMAsType<T>() where T : PrileliaBaseFormViewModel => VMAsType<T>(ViewModel);

        /// <summary>
        /// Set by AddFormContent, so it is null until the base constructor has run InitForm.
        /// </summary>
        protected Grid ButtonFormGrid { get; set; }
        /// <summary>
        /// All four buttons are created together by AddButtons, and SetViewModel tests only BtnOK
        /// before touching the others, so an AddButtons override that builds OK must also build
        /// Yes, No and Cancel.
        /// </summary>
        protected PrileliaButton BtnOK { get; set; }
        protected PrileliaButton BtnCancel { get; set; }
        protected PrileliaButton BtnYes { get; set; }
        protected PrileliaButton BtnNo { get; set; }

        /// <summary>
        /// Created by CreateButtonsArea; while it stays null, SetButtonFormGridPositions leaves out
        /// the buttons row.
        /// </summary>
        protected Border ButtonsAreaBorder { get; set; }

        protected override void SetViewModel(PrileliaBaseFormViewModel viewModel)
        {
            
            // The cast runs before base.SetViewModel, so a model of the wrong type throws before
            // any binding is changed.
            PrileliaButtonFormViewModel buttonvm = VMAsType<PrileliaButtonFormViewModel>(viewModel);
            base.SetViewModel(viewModel);
            // Lets the model close this window without holding a reference to it.
            buttonvm.CloseWindow = () => { this.Close(); };
            // Shows a modal ExceptionDialog whenever ExceptionThrown changes and is now true; a
            // change to false shows nothing.
            PropertyChangedSubscription.Create(buttonvm, nameof(buttonvm.ExceptionThrown), (_, e) =>
            {
                if (buttonvm.ExceptionThrown)
                {
                    var d = new ExceptionDialog(new ExceptionDialogViewModel(buttonvm.Exception, "Error running async command"));
                    d.ShowDialog();
                }
            });
            // Needed because the grid took its DataContext from ViewModel when it was built, and
            // ViewModel was still null at that point.
            ButtonFormGrid.SetBinding(FrameworkElement.DataContextProperty, new Binding() { Source = viewModel });
            if (BtnOK != null)
            {
                // Example: with Buttons set to OK | Cancel, OK and Cancel show while Yes and No
                // collapse, and collapsed buttons take no space in the dock panel.
                BtnOK.Visibility = buttonvm.Buttons.HasFlag(MessageBoxWindowButtons.OK) ? Visibility.Visible : Visibility.Collapsed;
                BtnYes.Visibility = buttonvm.Buttons.HasFlag(MessageBoxWindowButtons.Yes) ? Visibility.Visible : Visibility.Collapsed;
                BtnNo.Visibility = buttonvm.Buttons.HasFlag(MessageBoxWindowButtons.No) ? Visibility.Visible : Visibility.Collapsed;
                BtnCancel.Visibility = buttonvm.Buttons.HasFlag(MessageBoxWindowButtons.Cancel) ? Visibility.Visible : Visibility.Collapsed;
            }
            // Routes clicks reported by the model to OnButtonClick, which subclasses override.
            buttonvm.ButtonClickHandler = OnButtonClick;

        }

        /// <summary>
        /// The three auto-height rows hold the content, the buttons and the footer. DataContext
        /// takes whatever ViewModel is at build time, and SetViewModel rebinds it later.
        /// </summary>
        protected virtual Grid CreateButtonFormGrid() =>
            new Grid()
            {
                Name = "ButtonFormMainGrid",
                Background = Brushes.Transparent,
                Width = Double.NaN,
                Height = Double.NaN,
                Margin = new Thickness(0, 0, 0, 0),
                DataContext = ViewModel,
                 RowDefinitions =
                {
                    new RowDefinition(){Height = GridLength.Auto}, // content
                    new RowDefinition(){Height = GridLength.Auto}, // buttons
                    new RowDefinition(){Height = GridLength.Auto}, // Footer like copyright
                }
            };
        /// <summary>
        /// Index of the next free row; AddFormContent resets it to 0 before
        /// SetButtonFormGridPositions fills rows in order.
        /// </summary>
        protected int ButtonFormGridRow { get; set; } // this helps keep track

        /// <summary>
        /// Rows advance only when an element is placed, so missing pieces leave no gaps. For
        /// example, with no content the buttons go in row 0 and a footer in row 1.
        /// </summary>
        protected virtual void SetButtonFormGridPositions()
        {
            FrameworkElement content = CreateButtonFormContent();
            if (content != null)
            {
                Grid.SetRow(content, ButtonFormGridRow);
                if (ButtonsAreaBorder != null)
                {
                    Grid.SetColumn(ButtonsAreaBorder, 0);
                }
                ButtonFormGridRow++;
                ButtonFormGrid.Children.Add(content);
            }
            if (ButtonsAreaBorder != null)
            {
                SetButtonsRow(ButtonFormGridRow);
                ButtonFormGridRow++;
                ButtonFormGrid.Children.Add(ButtonsAreaBorder);
            }
            FrameworkElement footer = CreateFooterContent();
            if (footer != null)
            {
                Grid.SetRow(footer, ButtonFormGridRow);
                Grid.SetColumn(footer, 0);
                ButtonFormGrid.Children.Add(footer);
                ButtonFormGridRow++;
            }
        }

        /// <summary>
        /// Called with the next free row; override to place the buttons border elsewhere.
        /// </summary>
        protected virtual void SetButtonsRow(int row)
        {
            Grid.SetRow(ButtonsAreaBorder, row);
            Grid.SetColumn(ButtonsAreaBorder, 0);
        }

        protected override void AddFormContent(Border contentBorder)
        {
            // Gives the window its own NameScope before the grid is built.
            NameScope.SetNameScope(this, new NameScope());
            var stack = new StackPanel()
            {
                Name = "IsThisStackPanelUsed",
                Margin = new Thickness(0, 0, 0, 0),
                Width = Double.NaN,
                Height = Double.NaN,
                Background = Brushes.Transparent
            };
            contentBorder.Child = stack;
            ButtonFormGrid = CreateButtonFormGrid();
            stack.Children.Add(ButtonFormGrid); // add grid to the mainstack
            // Must run before SetButtonFormGridPositions, which adds ButtonsAreaBorder only if it
            // already exists.
            CreateContentComponents();
            ButtonFormGridRow = 0;
            SetButtonFormGridPositions();
        }

        /// <summary>
        /// simply calls CreateButtonsArea, but can be overridden to call other things
        /// </summary>
        protected virtual void CreateContentComponents()
        {
            CreateButtonsArea();
        }

        /// <summary>
        /// The outer DockPanel holds an optional left panel from CreateButtonLeftSide and then
        /// ButtonsDockPanel. As the last child, ButtonsDockPanel fills the remaining width and
        /// receives the buttons.
        /// </summary>
        protected virtual void CreateButtonsArea()
        {
            ButtonsAreaBorder = NewBorderWithStyle("ButtonBorderStyle");
            ButtonsAreaBorder.VerticalAlignment = VerticalAlignment.Top;
            ButtonsAreaBorder.Height = Double.NaN;
            var buttonsstack = new DockPanel()
            {
                Margin = new Thickness(0, 8, 0, 8),
                Height = Double.NaN,
                Width = Double.NaN,
                Background = null
            };
            ButtonsAreaBorder.Child = buttonsstack;
            StackPanel buttonsLeftPanel = CreateButtonLeftSide();
            if (buttonsLeftPanel != null)
            {
                buttonsstack.Children.Add(buttonsLeftPanel);
            }
            DockPanel buttonsDockPanel = new DockPanel()
            {
                Name = "ButtonsDockPanel",
                Margin = new Thickness(0, 0, 0, 0)
            };
            buttonsstack.Children.Add(buttonsDockPanel);

            AddButtons(buttonsDockPanel);
        }

        /// <summary>
        /// Returning null leaves the left side empty.
        /// </summary>
        protected virtual StackPanel CreateButtonLeftSide() => null;
        /// <summary>
        /// The button is created here and written back through ref, replacing whatever the caller
        /// passed in. Caption, tooltip and command are bound by path against the inherited
        /// DataContext, which SetViewModel points at the view model.
        /// </summary>
        protected virtual void SetupButton(DockPanel buttonsDockPanel, ref PrileliaButton thisButton, string buttonName, string captionPath, string tooltipPath, bool useAccent, string commandPath)
        {
            thisButton = new PrileliaButton();
            var bindingCaption = new Binding(captionPath);
            var toolTip = new ToolTip();
            toolTip.SetBinding(ContentControl.ContentProperty, new Binding(tooltipPath));
            if (!BindingOperations.IsDataBound(thisButton, ButtonBase.CommandProperty))
            {
                var binding = new Binding($"{commandPath}");
                thisButton.SetBinding(ButtonBase.CommandProperty, binding);
                thisButton.CommandParameter = thisButton; // pass the button so we know which button was pressed assuming a class will override btnOk etc.
            }
            // useAccent picks one of two styles, looked up as dynamic resources so that a style
            // supplied later by a theme is still applied.
            thisButton.SetResourceReference(FrameworkElement.StyleProperty, useAccent ? "PrileliaOKButton" : "PrileliaCancelButton");
            thisButton.HorizontalAlignment = HorizontalAlignment.Right;
            thisButton.VerticalAlignment = VerticalAlignment.Center;
            thisButton.Margin = new Thickness(0, 0, 8, 0);
            thisButton.SetBinding(ContentControl.ContentProperty, bindingCaption);
            // Each button docks to the right of the space left by earlier ones, so the first
            // button added ends up rightmost.
            DockPanel.SetDock(thisButton, Dock.Right);
            thisButton.ToolTip = toolTip;
            thisButton.Name = buttonName;
            buttonsDockPanel.Children.Add(thisButton);
        }
        /// <summary>
        /// Properties cannot be passed by ref, hence the local copies written back after each call.
        /// Because of the docking order, the buttons read left to right as OK, Yes, No, Cancel.
        /// </summary>
        protected virtual void AddButtons(DockPanel buttonsDockPanel)
        {
            var btnCancel = BtnCancel;
            SetupButton(buttonsDockPanel, ref btnCancel, "btnCancel", "CancelButtonCaption", "CancelButtonTooltip", false, "CancelCommand");
            BtnCancel = btnCancel;
            var btnNo = BtnNo;
            SetupButton(buttonsDockPanel, ref btnNo, "btnNo", "NoButtonCaption", "NoButtonTooltip", false, "NoCommand");
            BtnNo = btnNo;
            var btnYes = BtnYes;
            SetupButton(buttonsDockPanel, ref btnYes, "btnYes", "YesButtonCaption", "YesButtonTooltip", true, "YesCommand");
            BtnYes = btnYes;
            var btnOK = BtnOK;
            SetupButton(buttonsDockPanel, ref btnOK, "btnOK", "OKButtonCaption", "OKButtonTooltip", true, "OKCommand");
            BtnOK = btnOK;
            // Makes Enter press OK.
            BtnOK.IsDefault = true;
        }

        protected virtual FrameworkElement CreateFooterContent() => null;

        protected virtual void CloseWindow(object sender) => Close();

        /// <summary>
        /// An empty hook that SetViewModel hands to the model as ButtonClickHandler; override it to
        /// react to a button.
        /// </summary>
        protected virtual void OnButtonClick(Button sender)
        {

        }

        /// <summary>
        /// Hides Window.ShowDialog and returns the view model's Result instead of a bool?. It
        /// throws if ViewModel is not a PrileliaButtonFormViewModel.
        /// </summary>
        public new MessageBoxWindowResult ShowDialog()
        {
            // Blocks until the window closes; the bool? returned by Window.ShowDialog is
            // discarded.
            base.ShowDialog();
            return (ViewModel as PrileliaButtonFormViewModel).Result;
        }
        public MessageBoxWindowResult ShowDialog(PrileliaButtonFormViewModel vm)
        {
            // Assigning ViewModel reruns SetViewModel, so bindings and button visibility follow
            // the new model before the window opens.
            ViewModel = vm;
            base.ShowDialog();
            return VMAsType<PrileliaButtonFormViewModel>().Result;
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // When AccentColorBrush resolves to a SolidColorBrush, its color and this window's
            // Resources go to ColorExtension.CreateAccentColors; otherwise nothing is added.
            var accentColorBrush = TryFindResource("AccentColorBrush") as SolidColorBrush;
            if (accentColorBrush != null)
            {
                ColorExtension.CreateAccentColors(accentColorBrush.Color, Resources);
            }
        }
    }
}
