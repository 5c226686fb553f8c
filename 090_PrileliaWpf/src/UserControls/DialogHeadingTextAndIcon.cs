/*
 * Builds a dialog heading in code: an icon and a heading share the first grid row, and a wrapping
 * description sits under the heading, all bound by path to whatever DataContext the control
 * receives. The constructor gives the control its own name scope and then builds the grid. Only
 * after the three elements exist and are registered by name does it assemble a storyboard that
 * targets them by those names. On Loaded the storyboard fades each element in, slides the heading
 * in from the right and slides the description up from below.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Media.Animation;
using Prilelia.Wpf.Converters;

namespace Prilelia.Wpf.UserControls
{
	public class DialogHeadingTextAndIcon : UserControl
	{
		private Grid UCHeadingGrid;

		#region  Public Properties

		/// <summary>
		/// Exposed to subclasses so overrides of the Create methods can supply their own elements;
		/// each must be assigned before the layout and animation code reads it.
		/// </summary>
		protected SelectableTextBlock TbInstructionHeading { get; set; }
		protected Image ImgInstructionIcon { get; set; }
		protected SelectableTextBlock TbInstruction { get; set; }
		protected TranslateTransform TbInstructionHeadingTransForm { get; set; }
		protected Storyboard Storyboard { get; set; }

		#endregion

		public DialogHeadingTextAndIcon()
			: base()
		{
			// Subscribed first but runs only once the control is loaded, by which time
			// SetupAnimations has assigned Storyboard. Begin(this) resolves the target names in
			// this control's name scope, and since Loaded can fire again when the control is
			// re-added to a tree, the animation then replays.
			this.Loaded += (_,__) =>
			{
				this.Storyboard.Begin(this);
			};
			// The Create methods call RegisterName, which stores names in this scope, and the
			// storyboard finds its targets here. It must be set before SetupHeaderAndIconControl
			// runs, or RegisterName would find no scope.
			NameScope.SetNameScope(this, new NameScope());
			SetupHeaderAndIconControl();
		}

		protected void SetupHeaderAndIconControl()
		{
			Grid dialogGrid = new Grid();//Dialog Grid
			int rowIndex;

			this.UCHeadingGrid = dialogGrid;
			UCHeadingGrid.Name = "UCHeadingGrid";

			// Create one column with Auto size and two columns with Fill-size
			dialogGrid.ColumnDefinitions.Add(new ColumnDefinition() { Width = GridLength.Auto });
			// After the Auto icon column takes its width, the two star columns split the rest
			// 22:59. With 810 px left, that gives 220 and 590 px. The heading and the description
			// each span both star columns.
			dialogGrid.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(22, GridUnitType.Star) });
			dialogGrid.ColumnDefinitions.Add(new ColumnDefinition() { Width = new GridLength(59, GridUnitType.Star) });

			// Adds five Auto rows (i = 0 to 4); this method fills only rows 0 and 1, and an Auto
			// row holding nothing takes no height.
			for (int i = 0; i <= 4; i++)
			{
				dialogGrid.RowDefinitions.Add(new RowDefinition() { Height = GridLength.Auto });
			}
			rowIndex = 0;//always start at first row
						//Each Object fills a column and can fills 1 or 2 rows
			this.CreateHeadingInstructionText();
			this.CreateHeadingIcon();
			this.CreateInstructionText();

			//Do not lose the lines below

			Grid.SetRow(ImgInstructionIcon, rowIndex);
			Grid.SetColumn(ImgInstructionIcon, 0);
			Grid.SetColumnSpan(ImgInstructionIcon, 1);

			Grid.SetRow(TbInstructionHeading, rowIndex);
			Grid.SetColumn(TbInstructionHeading, 1);
			Grid.SetColumnSpan(TbInstructionHeading, 2);

			rowIndex = rowIndex + 1; //see note above

			Grid.SetRow(TbInstruction, rowIndex);
			Grid.SetColumn(TbInstruction, 1);
			Grid.SetColumnSpan(TbInstruction, 2);

			// Later children draw on top, so the heading is drawn above the others.
			dialogGrid.Children.Add(ImgInstructionIcon);
			dialogGrid.Children.Add(TbInstruction);
			dialogGrid.Children.Add(TbInstructionHeading);

			this.Content = dialogGrid;
			// Must follow the Create calls, because every animation targets an element or
			// transform name registered by them.
			SetupAnimations();

		}
		/// <summary>
		/// Virtual: an override must assign ImgInstructionIcon and register it under its Name,
		/// otherwise Grid.SetRow and the icon animations fail.
		/// </summary>
		protected virtual void CreateHeadingIcon()
		{
			ImgInstructionIcon = new Image();
			Binding binding1 = new Binding("HeaderIcon");
			binding1.Converter = new MessageEnumToImageConverter();

			Image instructionIcon = ImgInstructionIcon;
			instructionIcon.SetBinding(Image.SourceProperty, binding1);
			instructionIcon.VerticalAlignment = VerticalAlignment.Center;
			instructionIcon.Name = "imgInstructionIcon";
			instructionIcon.Margin = new Thickness(5, 5, 0, 0);
			this.RegisterName(ImgInstructionIcon.Name, ImgInstructionIcon);
		}

		protected void CreateInstructionText()
		{
			TbInstruction = new SelectableTextBlock() { };

			// The transform starts at (0, 0) and is registered under its own name so the
			// storyboard can animate its Y offset; the slide moves the rendering, not the layout
			// slot.
			TranslateTransform tinstructionTextTransForm = new TranslateTransform(0, 0);
			Binding binding2 = new Binding("Description");
			binding2.Mode = BindingMode.TwoWay;
			// A second binding on the same Description path feeds Visibility through a converter,
			// so the block's visibility follows the description value.
			Binding binding3 = new Binding("Description");
			binding3.Converter = new NullToCollapseConverter();

			SelectableTextBlock instruction = TbInstruction;
			instruction.RenderTransform = tinstructionTextTransForm;
			instruction.RenderTransformOrigin = new Point(0.5, 0.5);
			instruction.Name = "tbInstruction";
			instruction.Margin = new Thickness(5, 0, 5, 0);
			instruction.HorizontalAlignment = HorizontalAlignment.Stretch;
			// NaN means Auto size in WPF, so the block sizes to its content, capped by the
			// MaxWidth binding below.
			instruction.Width = double.NaN;
			instruction.Height = double.NaN;
			instruction.TextWrapping = TextWrapping.Wrap;
			instruction.SetBinding(TextBlock.TextProperty, binding2);
			// Dynamic resource reference by key: the style is looked up at runtime and follows
			// later changes to that resource.
			instruction.SetResourceReference(FrameworkElement.StyleProperty, "Normal");
			instruction.SetBinding(UIElement.VisibilityProperty, binding3);
			// Text wraps at the view model's TextContentMaxWidth; PrileliaDialogViewModel computes
			// it as FormMaxWidth minus 50.
			instruction.SetBinding(FrameworkElement.MaxWidthProperty, new Binding("TextContentMaxWidth"));
			this.RegisterName("tbInstructionTextTransForm", tinstructionTextTransForm);
			this.RegisterName(TbInstruction.Name, TbInstruction);
		}

		/// <summary>
		/// Virtual: an override must assign TbInstructionHeading and register both it and the
		/// transform under the names SetupAnimations targets.
		/// </summary>
		protected virtual void CreateHeadingInstructionText()
		{
			this.TbInstructionHeadingTransForm = new TranslateTransform(0, 0);
			this.RegisterName("tbInstructionHeadingTransForm", this.TbInstructionHeadingTransForm);
			TbInstructionHeading = new SelectableTextBlock() { };
			SelectableTextBlock instructionHeading = this.TbInstructionHeading;

			instructionHeading.RenderTransform = TbInstructionHeadingTransForm;
			instructionHeading.Name = "tbInstructionHeading";
			instructionHeading.VerticalAlignment = VerticalAlignment.Center;
			instructionHeading.HorizontalAlignment = HorizontalAlignment.Stretch;
			instructionHeading.Height = double.NaN;
			instructionHeading.TextWrapping = TextWrapping.Wrap;
			instructionHeading.SetBinding(TextBlock.TextProperty, new Binding("Header"));
			instructionHeading.Margin = new Thickness(5, 0, 5, 0);
			instructionHeading.SetBinding(FrameworkElement.MaxWidthProperty, new Binding("TextContentMaxWidth"));
			instructionHeading.SetResourceReference(FrameworkElement.StyleProperty, "AccentHeader16");
			this.RegisterName(TbInstructionHeading.Name, TbInstructionHeading);
		}
		#region  Animations

		/// <summary>
		/// All animations sit in one storyboard and start together when it begins; a BeginTime
		/// delays only its own animation. Each element gets a zero-length 0-to-0 opacity animation
		/// followed by a short 0-to-1 fade.
		/// </summary>
		protected virtual void SetupAnimations()
		{
			this.Storyboard = new Storyboard();

			// Add storyboard animations

			// Opacity (0-1) is used to make the element visible after the first animation frame
			DoubleAnimation daHeaderOpacityReset = new DoubleAnimation(0, 0, new Duration(TimeSpan.Zero));
			Storyboard.SetTargetName(daHeaderOpacityReset, TbInstructionHeading.Name);
			Storyboard.SetTargetProperty(daHeaderOpacityReset, new PropertyPath(Control.OpacityProperty));
			this.Storyboard.Children.Add(daHeaderOpacityReset);


			DoubleAnimation daHeaderOpacity = new DoubleAnimation(0, 1, new Duration(TimeSpan.FromMilliseconds(2)));
			Storyboard.SetTargetName(daHeaderOpacity, TbInstructionHeading.Name);
			Storyboard.SetTargetProperty(daHeaderOpacity, new PropertyPath(Control.OpacityProperty));
			this.Storyboard.Children.Add(daHeaderOpacity);

			// The heading's transform runs from X = 50 to 0 over one second. Ease-out with power 9
			// puts most of the motion near the start: at 0.25 s the progress is 1 − 0.75^9 ≈
			// 0.925, leaving X ≈ 3.75 px.
			DoubleAnimation daHeaderSlide = new DoubleAnimation(50, 0, new Duration(TimeSpan.FromSeconds(1)));
			daHeaderSlide.AutoReverse = false;
			daHeaderSlide.EasingFunction = new PowerEase() { EasingMode = EasingMode.EaseOut, Power = 9 };
			Storyboard.SetTargetName(daHeaderSlide, "tbInstructionHeadingTransForm");
			Storyboard.SetTargetProperty(daHeaderSlide, new PropertyPath(TranslateTransform.XProperty));
			this.Storyboard.Children.Add(daHeaderSlide);

			DoubleAnimation daImgOpacityReset = new DoubleAnimation(0, 0, new Duration(TimeSpan.Zero));
			Storyboard.SetTargetName(daImgOpacityReset, ImgInstructionIcon.Name);
			Storyboard.SetTargetProperty(daImgOpacityReset, new PropertyPath(Control.OpacityProperty));
			this.Storyboard.Children.Add(daImgOpacityReset);


			DoubleAnimation daImgOpacity = new DoubleAnimation(0, 1, new Duration(TimeSpan.FromMilliseconds(1)));
			Storyboard.SetTargetName(daImgOpacity, ImgInstructionIcon.Name);
			Storyboard.SetTargetProperty(daImgOpacity, new PropertyPath(Control.OpacityProperty));
			this.Storyboard.Children.Add(daImgOpacity);

			DoubleAnimation daInstOpacityReset = new DoubleAnimation(0, 0, new Duration(TimeSpan.Zero));
			Storyboard.SetTargetName(daInstOpacityReset, TbInstruction.Name);
			Storyboard.SetTargetProperty(daInstOpacityReset, new PropertyPath(Control.OpacityProperty));
			this.Storyboard.Children.Add(daInstOpacityReset);


			DoubleAnimation daInstOpacity = new DoubleAnimation(0, 1, new Duration(TimeSpan.FromMilliseconds(1)));
			// The description's fade and slide both start 5 ms in, and until then its zero-length
			// reset holds opacity at 0. Without the reset, the text would show at its final place
			// before the slide begins.
			daInstOpacity.BeginTime = TimeSpan.FromMilliseconds(5);
			Storyboard.SetTargetName(daInstOpacity, TbInstruction.Name);
			Storyboard.SetTargetProperty(daInstOpacity, new PropertyPath(Control.OpacityProperty));
			this.Storyboard.Children.Add(daInstOpacity);

			// Slides the description up from 15 px below its place, using the same ease as the
			// heading.
			DoubleAnimation daInstSlide = new DoubleAnimation(15, 0, new Duration(TimeSpan.FromSeconds(1)));
			daInstSlide.AutoReverse = false;
			daInstSlide.BeginTime = TimeSpan.FromMilliseconds(5);
			Storyboard.SetTargetName(daInstSlide, "tbInstructionTextTransForm");
			Storyboard.SetTargetProperty(daInstSlide, new PropertyPath(TranslateTransform.YProperty));
			daInstSlide.EasingFunction = new PowerEase() { EasingMode = EasingMode.EaseOut, Power = 9 };
			this.Storyboard.Children.Add(daInstSlide);

		}
		#endregion
	}
}
