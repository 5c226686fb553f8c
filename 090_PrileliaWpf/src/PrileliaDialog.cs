/*
 * Builds a standard dialog: a heading with an icon, a middle area that subclasses replace through
 * CreateDialogueContent, and a footer showing an icon and text. ButtonDetailFormContent assembles
 * the heading and middle area into a grid kept in _dialogueGrid. SetViewModel points that grid's
 * DataContext at the model so the heading and content bindings resolve. CreateFooterContent
 * overrides the footer hook with a border whose visibility follows the model's footer text.
 */
using C1.WPF;
using Prilelia.Wpf.Converters;
using Prilelia.Wpf.CustomWindow;
using Prilelia.Wpf.Enums;
using Prilelia.Wpf.UserControls;
using Prilelia.Wpf.ViewModels;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;

namespace Prilelia.Wpf
{
    public class PrileliaDialog : ButtonFormWithDetails
    {
        public PrileliaDialog() : base()
        {
            Loaded += (_, __) => OnLoaded();
        }
        public PrileliaDialog(PrileliaButtonFormViewModel viewModel) : base(viewModel)
        {
            Loaded += (_, __) => OnLoaded();
        }

        protected override void InitForm()
        {
            base.InitForm();

        }
        /// <summary>
        /// Created by ButtonDetailFormContent. SetViewModel dereferences it whenever a model is
        /// given, so that method must have run before a model is assigned.
        /// </summary>
        Grid _dialogueGrid { get; set; }
        protected override void SetViewModel(PrileliaBaseFormViewModel viewModel)
        {
            base.SetViewModel(viewModel);
            if (viewModel != null)
            {
                // Rebinds because the grid was built with DataContext = ViewModel, which can be
                // null at build time.
                _dialogueGrid.SetBinding(FrameworkElement.DataContextProperty, new Binding() { Source = viewModel });
            }
        }

        protected override FrameworkElement ButtonDetailFormContent()
        {
            _dialogueGrid =
            new Grid()
            {
                Background = Brushes.White,
                Width = Double.NaN,
                Height = Double.NaN,
                Margin = new Thickness(0, 10, 0, 0),
                DataContext = ViewModel
            };

            // An auto column sized to the heading, then two star columns that split the remaining
            // width 21 to 59; with 800 pixels left over they get 210 and 590.
            _dialogueGrid.ColumnDefinitions.Add(new ColumnDefinition() { Width = GridLength.Auto });
            _dialogueGrid.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(21, GridUnitType.Star) });
            _dialogueGrid.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(59, GridUnitType.Star) });

            // Adds three auto rows, indices 0 to 2 inclusive; the heading uses row 0 and the
            // dialogue content row 1.
            for (int i = 0; i <=2; i++)
            {
                _dialogueGrid.RowDefinitions.Add(new RowDefinition() { Height = GridLength.Auto });
            }
            var currentRow = 0;
            var heading = new DialogHeadingTextAndIcon();
            Grid.SetRow(heading, currentRow);
            Grid.SetColumn(heading, 0);
            _dialogueGrid.Children.Add(heading);
            currentRow++; // 1
            FrameworkElement dialogueContent = CreateDialogueContent();
            Grid.SetRow(dialogueContent, currentRow);
            Grid.SetColumn(dialogueContent, 0);
            // Spans all three columns, so the content width is not limited by the heading column.
            Grid.SetColumnSpan(dialogueContent, 3);
            _dialogueGrid.Children.Add(dialogueContent);
            currentRow++; // 2

            return _dialogueGrid;
        }
        private void OnLoaded()
        {
            var ns = NameScope.GetNameScope(this);
        }

        /// <summary>
        /// Create the middle part of the form. The buttons are in the bottom section, the icon and dialogue
        /// heading are in the top section.
        /// So you don't need to set the grid's row.
        /// To make a dialogue box we need DialogStreamMessage binding
        /// </summary>
        protected virtual FrameworkElement CreateDialogueContent()
        {
            // The default is an empty white Border. An override must not return null, because
            // Grid.SetRow rejects a null element.
            return new Border
            {
                Margin = new Thickness(0, 10, 0, 0),
                VerticalAlignment = VerticalAlignment.Top,
                Height = Double.NaN,
                Background = Brushes.White,
                BorderBrush = Brushes.DarkGray,
                BorderThickness = new Thickness(0, 0, 0, 0),
                Padding = new Thickness(0, 0, 0, 0)
            };

        }

        protected override FrameworkElement CreateFooterContent()
        {
            // Unlike the base hook, this always returns a footer element, and its bound Visibility
            // decides whether it shows.
            var border = NewBorderWithStyle("FooterBorderStyle");
            border.Width = Double.NaN;
            border.SetBinding(VisibilityProperty, new Binding("FooterText") { Converter = new NullToCollapseConverter() }); // only have a footer if there's footer text
            var stackPanel = new StackPanel() { Height = Double.NaN, Orientation = Orientation.Horizontal };
            border.Child = stackPanel;
            var bindingFooterIcon = new Binding("FooterIcon");
            // MessageEnumToImageConverter turns the FooterIcon value into the image source.
            bindingFooterIcon.Converter = new MessageEnumToImageConverter();
            var transformGroup = new TransformGroup();
            // Only the 0.5 scale has an effect; the skew, rotation and translation are identity
            // values. With the origin at the centre, the icon draws at half size around its
            // middle, and as a render transform it does not shrink the layout space the image
            // takes.
            var scaleTransform = new ScaleTransform(.5, .5);
            var skewTransform = new SkewTransform(0, 0);
            var rotateTransform = new RotateTransform(0);
            var translateTransform = new TranslateTransform(0, 0);
            transformGroup.Children.Add(scaleTransform);
            transformGroup.Children.Add(skewTransform);
            transformGroup.Children.Add(rotateTransform);
            transformGroup.Children.Add(translateTransform);
            var footerImage = new Image();
            footerImage.SetBinding(Image.SourceProperty, bindingFooterIcon);
            footerImage.Name = "footerImage";
            footerImage.RenderTransformOrigin = new Point(.5, .5);
            footerImage.HorizontalAlignment = HorizontalAlignment.Left;
            footerImage.VerticalAlignment = VerticalAlignment.Center;
            footerImage.Width = Double.NaN;
            footerImage.Height = Double.NaN;
            footerImage.RenderTransform = transformGroup;
            stackPanel.Children.Add(footerImage);

            var footerMessage = new TextBlock()
            {
                HorizontalAlignment = HorizontalAlignment.Stretch,
                VerticalAlignment = VerticalAlignment.Center,
            };
            // Bound to the same FooterText that drives the border's visibility.
            footerMessage.SetBinding(TextBlock.TextProperty, new Binding("FooterText"));
            footerMessage.SetResourceReference(FrameworkElement.StyleProperty, "FooterTextStyle");
            footerMessage.TextWrapping = TextWrapping.Wrap;
            stackPanel.Children.Add(footerMessage);

            return border;
        }
    }

}
