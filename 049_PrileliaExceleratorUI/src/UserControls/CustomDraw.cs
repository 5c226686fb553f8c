namespace Prilelia.Excelerator.UI.UserControls
{
    using System;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Runtime.ConstrainedExecution;
    using System.Security.Permissions;
    using System.Threading;
    using System.Windows.Forms;
    using Prilelia.Excelerator.UI.Properties;
    using Microsoft.VisualBasic;

    /// <summary>
    /// Class that paints a rounded rectange around user controls.
    /// </summary>
    public class CustomDraw
    {
        internal static Color _FillColour;

        /// <summary>
        /// Method to fill a user control and show a border around it.
        /// </summary>
        /// <param name="ControlToDraw"> Control to be drawn on </param>
        /// <param name="UseCustomColour"> True if not using theme colour, False if using theme colour </param>
        /// <param name="DrawOnlyBorder"> Determines whether the fill should be done </param>
        /// <param name="Radius"> Radius of the rounded edges </param>
        /// <param name="CustomColour"> Custom Colour, passed as an object type. Only used when UseCustomColour is True </param>
        public static void FillControlWithBorder(Control ControlToDraw, bool UseCustomColour, bool DrawOnlyBorder, int Radius = 0, object CustomColour = null)
        {
            // Width - 1 and Height - 1 keep the right and bottom edges inside the bitmap, whose
            // last pixel index is Width - 1. Padding then shrinks the area: a 100x40 control with
            // padding 5 on every side gives (5, 5, 89, 29).
            var fillSpace = AdjustRect(new (0, 0, ControlToDraw.Width - 1, ControlToDraw.Height - 1), ControlToDraw.Padding);
            // The shape is drawn into an offscreen bitmap the size of the control, which then
            // becomes its BackgroundImage.
            Bitmap? bitmap = new (ControlToDraw.Width, ControlToDraw.Height);
            var g = Graphics.FromImage(bitmap);

            try
            {
                if (UseCustomColour)
                {
                    _FillColour = (Color)CustomColour;
                }
                else if (Thread.GetData(Thread.GetNamedDataSlot("ThemeColour")) == null)
                {
                    _FillColour = Color.FromArgb(6, 61, 124);
                }
                else
                {
                    _FillColour = (Color)Thread.GetData(Thread.GetNamedDataSlot("ThemeColour"));
                }
            }

            catch (Exception exc)
            {
                // Unboxing fails if CustomColour is null or not a Color, or if the slot holds
                // something else; LightBlue is used instead.
                _FillColour = Color.LightBlue;
            }

            var shadeColour = GetShadeColour(_FillColour);
            var borderColour = GetBorderColour(_FillColour);
            Pen? borderPen = new Pen(borderColour, 1F);
            borderPen.Alignment = PenAlignment.Inset;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            Brush brush;
            // With DrawOnlyBorder set, no fill is painted, so only the outline shows on the new
            // bitmap.
            if (!DrawOnlyBorder)
            {
                brush = new LinearGradientBrush(fillSpace, _FillColour, shadeColour, LinearGradientMode.Vertical);
                g.FillPath(brush, GetRoundedRectPath(fillSpace, Radius));
            }

            // The border is drawn after the fill so it sits on top of the gradient edge.
            g.DrawPath(borderPen, GetRoundedRectPath(fillSpace, Radius));

            try
            {
                ControlToDraw.BackgroundImage = (Image)bitmap;
            }

            catch (Exception exc)
            {
            }

            finally
            {
                brush = null;
                g.Dispose();
                bitmap = null;
                // _FillColour is a shared static that is reset after every call, so it holds a
                // meaningful value only while this method runs.
                _FillColour = default;
                shadeColour = default;
            }
        }

        private Color GetThemeColour(Color CustomColour)
        {
            return default;
        }

        /// <summary>
        /// Use to return a Icon object to the use in .Icon assignments on Forms.
        /// </summary>
        /// <returns> Returns an Icon </returns>
        public static Icon StandardFormIcon()
        {
            return Resources.DesktopIcon;
        }

        /// <summary>
        /// White pixels become transparent in the returned bitmap.
        /// </summary>
        public static Bitmap ConvertFromIconToBMP()
        {
            var bmp = Resources.Final.ToBitmap();
            bmp.MakeTransparent(Color.White);
            return bmp;
        }

        /// <summary>
        /// Function that gets a lighter shade of the passed in colour.
        /// </summary>
        /// <param name="ThemeColour"> Colour to get a shade from </param>
        /// <returns> A shade colour </returns>
        private static Color GetShadeColour(Color ThemeColour)
        {
            // Each channel is raised by 80 and capped at 255, for example (6, 61, 124) becomes
            // (86, 141, 204).
            var R = (int)Interaction.IIf(ThemeColour.R + 80 > 255, 255, ThemeColour.R + 80);
            var G = (int)Interaction.IIf(ThemeColour.G + 80 > 255, 255, ThemeColour.G + 80);
            var B = (int)Interaction.IIf(ThemeColour.B + 80 > 255, 255, ThemeColour.B + 80);
            return Color.FromArgb(R, G, B);
        }

        /// <summary>
        /// Function that gets a slightly darker border colour from the passed in colour.
        /// </summary>
        /// <param name="ThemeColour"> Colour to get border colour from </param>
        /// <returns> A border colour </returns>
        private static Color GetBorderColour(Color ThemeColour)
        {
            int R = ThemeColour.R;
            int G = ThemeColour.G;
            int B = ThemeColour.B;
            // Greys are darkened by 50 on every channel, clamped to black, so they stay grey.
            // Otherwise only the strongest channel drops by 50, with ties going to R before G. For
            // example, (6, 61, 124) becomes (6, 61, 74).
            if (R == G && R == B)
            {
                if (R - 50 < 0)
                {
                    R = 0;
                    G = 0;
                    B = 0;
                }
                else
                {
                    R = R - 50;
                    G = G - 50;
                    B = B - 50;
                }
            }

            else if (R >= G && R >= B)
            {
                if (R - 50 < 0)
                {
                    R = 0;
                }
                else
                {
                    R = R - 50;
                }
            }

            else if (G >= R && G >= B)
            {
                if (G - 50 < 0)
                {
                    G = 0;
                }
                else
                {
                    G = G - 50;
                }
            }

            else if (B >= R && B >= G)
            {
                if (B - 50 < 0)
                {
                    B = 0;
                }
                else
                {
                    B = B - 50;
                }
            }

            return Color.FromArgb(R, G, B);
        }

        /// <summary>
        /// Function that will return a GraphicsPath for a rectangle with rounded corners.
        /// </summary>
        /// <param name="BaseRect"> The rectangle to round </param>
        /// <param name="CornerRadius"> The radius of the rounding to be applied to the corners. If zero a normal rectangle is returned </param>
        /// <returns> GraphicsPath object that outlines the shape </returns>
        private static GraphicsPath GetRoundedRectPath(RectangleF BaseRect, int CornerRadius)
        {
            GraphicsPath outline = new GraphicsPath();
            // A zero radius gives a plain rectangle. Otherwise a 2 x radius square is moved
            // clockwise through the four corners, starting top-left, and the path is closed to
            // join them.
            if (CornerRadius == 0)
            {
                outline.AddRectangle(BaseRect);
                return outline;
            }

            var diameter = new RectangleF(BaseRect.Location, new SizeF((float)(((double)CornerRadius) * 2), (float)(((double)CornerRadius) * 2)));
            outline.AddArc(diameter, 180, 90);
            diameter.X = BaseRect.Right - CornerRadius * 2;
            outline.AddArc(diameter, 270, 90);
            diameter.Y = BaseRect.Bottom - CornerRadius * 2;
            outline.AddArc(diameter, 0, 90);
            diameter.X = BaseRect.Left;
            outline.AddArc(diameter, 90, 90);
            outline.CloseFigure();
            return outline;
        }

        /// <summary>
        /// Function to get a Rectangle that is the same size as the passed in Rectangle minus the padding.
        /// </summary>
        /// <param name="BaseRect"> Rectangle to return a Subset of </param>
        /// <param name="Pad"> Padding the that should be deducted from BaseRect </param>
        /// <returns> A new Rectangle object </returns>
        private static Rectangle AdjustRect(Rectangle BaseRect, Padding Pad)
        {
            BaseRect.Width = BaseRect.Width - Pad.Horizontal;
            BaseRect.Height = BaseRect.Height - Pad.Vertical;
            BaseRect.Offset(Pad.Left, Pad.Top);
            return BaseRect;
        }

        /// <summary>
        /// Gets the location of the mouse when it is first clicked down within the client area of the client window.
        /// </summary>
        /// <param name="e"> The MouseEventArgs object representing the mouse state when clicked </param>
        public static void MouseDown(object sender, MouseEventArgs e)
        {
            // The press point is in the control's client coordinates and stored in one static
            // field, so only one drag can be tracked at a time. MouseMove and MouseUp need
            // MouseDown to run first.
            WinLocation = e.Location;
        }

        /// <summary>
        /// Moves the pased in form to the current location it has been dragged to
        /// </summary>
        /// <param name="FormToMove"> The form to move </param>
        /// <param name="e"> The MouseEventArgs object representing the mouse state when the mouse is released </param>
        public static void MouseUp(Control FormToMove, MouseEventArgs e)
        {
            Size SizeMoved = new Size(WinLocation);
            SizeMoved.Width = e.X - WinLocation.X;
            SizeMoved.Height = e.Y - WinLocation.Y;
            FormToMove.Location = Point.Add(FormToMove.Location, SizeMoved);
        }

        /// <summary>
        /// Moves the passed in form as the mouse is being dragged.
        /// </summary>
        /// <param name="FormToMove"> The form to move </param>
        /// <param name="e"> The MouseEventArgs object representing the mouse state when the mouse is being dragged </param>
        public static void MouseMove(Control FormToMove, MouseEventArgs e)
        {
            // Moving the form by the cursor's offset from the press point keeps that point under
            // the cursor. Pressing at (10, 5) and moving to (25, 8) shifts the form by (15, 3).
            Size SizeMoved = new Size(WinLocation);
            SizeMoved.Width = e.X - WinLocation.X;
            SizeMoved.Height = e.Y - WinLocation.Y;
            FormToMove.Location = Point.Add(FormToMove.Location, SizeMoved);
        }

        private static Point WinLocation;
    }
}
