Namespace Prilelia.Excelerator.Forms

    ''' <summary>
    ''' This form superset is used to provide paint functionality and allows 
    ''' for the form to have a neater layout.  NOTE: use this class if fixed
    ''' colours and control arrangements are desired.
    ''' </summary>
    Public Class ExceleratorBaseForm
        Inherits ExceleratorBaseExHandlingForm

        '#Properties / Member Variables"
        Public Event CloseSelected()
        Private _EscToClose As Boolean
        Private _isDone As Boolean = False
        Private _winLocation As Point

        '#Properties"
        ''' <summary>
        ''' Whether Excelerator should shut a window when Esc is pressed.
        ''' </summary>
        Public Property EscToClose() As Boolean
            Get
                Return _EscToClose
            End Get
            Set(ByVal value As Boolean)
                _EscToClose = value
            End Set
        End Property

        '#Methods: Publics"
        ''' <summary>
        ''' Fills a control with a graduate coutour and draws a border around the control.
        ''' </summary>
        ''' <param name="useCustomColour">Whether to use a custom colour or the theme colour.</param>
        ''' <param name="drawOnlyBorder">Whether to draw just the border and not fill.</param>
        ''' <param name="customColour">An object that holds the custom colour to use if chosen by the user.</param>
        Protected Sub FillControlWithBorder(ByVal controlToDraw As Control, ByVal useCustomColour As Boolean, ByVal drawOnlyBorder As Boolean, Optional ByVal radius As Integer = Nothing, Optional ByVal customColour As Object = Nothing)
            Dim themeColour As Color
            ' Taking one pixel off the width and height keeps the right and bottom border lines
            ' inside the bitmap. The padding then shrinks the drawn area further.
            Dim rect As RectangleF = AdjustRect(New Rectangle(0, 0, controlToDraw.Width - 1, controlToDraw.Height - 1), controlToDraw.Padding)
            Dim fillBrush As Brush
            Dim bm As New Bitmap(controlToDraw.Width, controlToDraw.Height)
            Dim g As Graphics = Graphics.FromImage(bm)
            Dim borderPen As Pen
            Dim shadeColour As Color
            Dim borderColour As Color

            Try
                If useCustomColour = True Then
                    themeColour = (customColour)
                Else
                    If Threading.Thread.GetData(Threading.Thread.GetNamedDataSlot("ThemeColour")) Is Nothing Then
                        themeColour = Color.FromArgb(65, 169, 64)
                    Else
                        themeColour = Threading.Thread.GetData(Threading.Thread.GetNamedDataSlot("ThemeColour"))
                    End If
                End If
            Catch ex As Exception
                ' A customColour that cannot convert to Color ends up here and falls back to
                ' LightBlue.
                themeColour = Color.LightBlue
            End Try

            shadeColour = GetShadeColour(themeColour)
            borderColour = GetBorderColour(themeColour)

            If drawOnlyBorder = False Then
                fillBrush = New Drawing2D.LinearGradientBrush(rect, themeColour, shadeColour, Drawing2D.LinearGradientMode.Vertical)
                Using fillPath As Drawing2D.GraphicsPath = GetRoundedRectPath(rect, radius)
                    g.FillPath(fillBrush, fillPath)
                End Using
                fillBrush.Dispose()
            End If

            ' Inset keeps the one-pixel border inside the path instead of straddling its edge.
            borderPen = New Pen(borderColour, 1) With {.Alignment = Drawing2D.PenAlignment.Inset}
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            Using borderPath As Drawing2D.GraphicsPath = GetRoundedRectPath(rect, radius)
                g.DrawPath(borderPen, borderPath)
            End Using
            borderPen.Dispose()

            Try
                Dim oldImage As Image = controlToDraw.BackgroundImage
                controlToDraw.BackgroundImage = bm
                If oldImage IsNot Nothing Then oldImage.Dispose()
            Catch ex As Exception
                ' If a back-forth resize happens, the background can become to 0 and trying to change the background image gives an Parameter Error
            Finally
                fillBrush = Nothing
                g.Dispose()
                bm = Nothing
                themeColour = Nothing
                shadeColour = Nothing
            End Try
        End Sub

        ''' <summary>
        ''' Returns the Excelerator icon.
        ''' </summary>
        Protected Function SetFormIcon() As Icon
            Return My.Resources.Excelerator
        End Function

        ''' <summary>
        '''Converts an Icon to a bitmap. 
        ''' </summary>
        Protected Function ConvertFromIconToBMP() As Bitmap
            Dim mBitmap As Bitmap
            mBitmap = My.Resources.Final.ToBitmap
            mBitmap.MakeTransparent(Color.White)
            Return mBitmap
        End Function

        ''' <summary>
        ''' Returns a lighter colour. Takes a colour as a parameter.
        ''' </summary>
        ''' <param name="themeColour">The colour to lighten.</param>
        Protected Function GetShadeColour(ByVal themeColour As Color) As Color
            Dim r As Integer
            Dim g As Integer
            Dim b As Integer

            ' Each channel is raised by 80 and capped at 255. For example, (65,169,64) becomes
            ' (145,249,144). Alpha is not carried over, so the result is opaque.
            r = IIf(themeColour.R + 80 > 255, 255, themeColour.R + 80)
            g = IIf(themeColour.G + 80 > 255, 255, themeColour.G + 80)
            b = IIf(themeColour.B + 80 > 255, 255, themeColour.B + 80)

            Return Color.FromArgb(r, g, b)
        End Function

        ''' <summary>
        ''' Returns a darker colour. Takes a colour as a parameter.
        ''' </summary>
        Protected Function GetBorderColour(ByVal themeColour As Color) As Color
            Dim red As Integer = themeColour.R
            Dim green As Integer = themeColour.G
            Dim blue As Integer = themeColour.B

            ' A gray drops 50 on all channels, or goes to black below 50. Otherwise only the
            ' strongest channel drops 50, floored at 0, and red wins ties. For example,
            ' (65,169,64) becomes (65,119,64).
            If red = green AndAlso red = blue Then ' Colour is gray
                If (red - 50) < 0 Then
                    red = 0
                    green = 0
                    blue = 0
                Else
                    red -= 50
                    green -= 50
                    blue -= 50
                End If
            ElseIf red >= green AndAlso red >= blue Then
                If (red - 50) < 0 Then
                    red = 0
                Else
                    red -= 50
                End If
            ElseIf green >= red AndAlso green >= blue Then
                If (green - 50) < 0 Then
                    green = 0
                Else
                    green -= 50
                End If
            ElseIf blue >= red AndAlso blue >= green Then
                If (blue - 50) < 0 Then
                    blue = 0
                Else
                    blue -= 50
                End If
            End If

            Return Color.FromArgb(red, green, blue)
        End Function

        ''' <summary>
        ''' Function to draw a path
        ''' </summary>
        Protected Function GetRoundedRectPath(ByVal baseRect As RectangleF, ByVal cornerRadius As Integer) As Drawing2D.GraphicsPath
            Dim arcRect As RectangleF
            Dim path As Drawing2D.GraphicsPath

            path = New Drawing2D.GraphicsPath

            ' The optional radius defaults to Nothing, which is 0 for an Integer, so callers that
            ' omit it get square corners.
            If (cornerRadius = 0) Then
                path.AddRectangle(baseRect)
            Else
                With path
                    ' Each corner arc sits in a square twice the radius wide, and the arcs are
                    ' added clockwise from the top-left. A radius above half the shorter side
                    ' makes the arcs overlap.
                    arcRect = New RectangleF(baseRect.Location, New SizeF(cornerRadius * 2, cornerRadius * 2))
                    .AddArc(arcRect, 180, 90)
                    arcRect.X = baseRect.Right - (cornerRadius * 2)
                    .AddArc(arcRect, 270, 90)
                    arcRect.Y = baseRect.Bottom - (cornerRadius * 2)
                    .AddArc(arcRect, 0, 90)
                    arcRect.X = baseRect.Left
                    .AddArc(arcRect, 90, 90)
                    .CloseFigure()
                End With
            End If

            Return path
        End Function

        ''' <summary>
        ''' Used to draw borders
        ''' </summary>
        Protected Function AdjustRect(ByVal baseRect As Rectangle, ByVal pad As Padding) As Rectangle
            ' Padding of 5 on every side turns a 100x50 rectangle at (0,0) into a 90x40 rectangle
            ' at (5,5).
            baseRect.Width -= pad.Horizontal
            baseRect.Height -= pad.Vertical
            baseRect.Offset(pad.Left, pad.Top)

            Return baseRect
        End Function


        '#Methods: Events"
        ''' <summary>
        ''' Captures when a key is pressed. Escapes the window if escape is pressed
        ''' </summary>
        Private Sub ExceleratorBaseFormKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
            KeyHandler(e)
        End Sub

        Protected Overridable Sub KeyHandler(ByVal e As KeyPressEventArgs)
            ' KeyPreview is set on the form, so Esc reaches this handler even when a child control
            ' has focus.
            If EscToClose = True AndAlso e.KeyChar = Convert.ToChar(Keys.Escape) Then
                Me.Close()
            End If
        End Sub

        ''' <summary>
        ''' Paints the form
        ''' </summary>
        Private Sub FrmFixedBasePaint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
            PaintControlsOnce(False)
        End Sub

        Protected Sub PaintControlsOnce(ByVal force As Boolean)
            ' Setting BackgroundImage invalidates the control, so drawing on every Paint would
            ' keep queuing new paints. The flag limits drawing to the first paint, unless force is
            ' passed. Designer views are skipped.
            If Not Me.DesignMode AndAlso (False = _isDone Or force) Then
                PaintControls()
                _isDone = True
            End If
        End Sub

        Protected Overridable Sub PaintControls()
            FillControlWithBorder(Me.pnlHeading, False, False)
            ' Only the form's border is drawn, with rounded corners. The heading gets a gradient
            ' fill with square corners.
            FillControlWithBorder(Me, False, True, 5)
        End Sub

        ''' <summary>
        ''' Positions controls after a form resize
        ''' </summary>
        Protected Overridable Sub ResizeFormEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
            ' The background bitmaps have the control size from when they were drawn, so they are
            ' rebuilt once a resize finishes.
            PaintControls()
        End Sub

        Protected Overridable Sub ProcessCloseSelected()
            Me.Close()
        End Sub

        ''' <summary>
        ''' Besides raise a closure event on the form will close the form
        ''' </summary>
        Private Sub GrpCloseClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlCloseSurround.Click, picClose.Click
            ' The event is raised before closing, so handlers run while the form is still open.
            ' Subclasses can override ProcessCloseSelected to replace the close.
            RaiseEvent CloseSelected()
            ProcessCloseSelected()
        End Sub

        ''' <summary>
        ''' Handles the mouse enter and fills the icon control with a maroon color when A user
        ''' hovers over the close buttom.
        ''' </summary>
        Private Sub GrpCloseMouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlCloseSurround.MouseEnter, picClose.MouseEnter
            ' The hover look is a dark red rounded fill. Leaving clears it by dropping the
            ' background image.
            FillControlWithBorder(Me.pnlCloseSurround, True, False, 5, Color.DarkRed)
        End Sub

        ''' <summary>
        ''' Handles the mouse leave event and makes the close icon transparent when the
        ''' cursor leaves the button area.
        ''' </summary>
        Private Sub GrpCloseMouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlCloseSurround.MouseLeave, picClose.MouseLeave
            Dim oldImage As Image = Me.pnlCloseSurround.BackgroundImage
            Me.pnlCloseSurround.BackgroundImage = Nothing
            If oldImage IsNot Nothing Then oldImage.Dispose()
            Me.pnlCloseSurround.BackColor = Color.Transparent
        End Sub

        ' Calls appropriate functions to make the form draggable through the title bar
        Private Sub Panel1MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlHeading.MouseDown, lblTitle.MouseDown
            ' Compares the text of the held buttons, so the drag only starts when the left button
            ' alone is held. With more buttons held the text is "Left, Right" and nothing happens.
            If String.Compare(Control.MouseButtons.ToString, "Left") = 0 Then
                MouseDown(sender, e)
            End If
        End Sub

        Private Sub Panel1MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlHeading.MouseMove, lblTitle.MouseMove
            If String.Compare(Control.MouseButtons.ToString, "Left") = 0 Then
                MouseMove(Me, e)
            End If
        End Sub

        Private Sub Panel1MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlHeading.MouseUp, lblTitle.MouseUp
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                MouseUp(Me, e)
            End If
        End Sub

        ''' <summary>
        ''' Stores the grab point in the coordinates of the control that was pressed, either
        ''' pnlHeading or lblTitle. Mouse capture keeps the following move events on that same
        ''' control, so later points are measured in the same coordinates.
        ''' </summary>
        Protected Sub MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            _winLocation = e.Location
        End Sub

        Protected Sub MouseUp(ByVal formToMove As Control, ByVal e As System.Windows.Forms.MouseEventArgs)
            Dim cMovement As New Size(_winLocation)

            cMovement.Width = e.X - _winLocation.X
            cMovement.Height = e.Y - _winLocation.Y
            formToMove.Location = Point.Add(formToMove.Location, cMovement)
        End Sub

        ''' <summary>
        ''' Moves the form by the cursor's offset from the grab point. Because the form follows the
        ''' cursor, the cursor ends up back at the grab point. For example, a grab at (100,10) and a
        ''' move to (105,12) shift the form by (5,2).
        ''' </summary>
        Protected Sub MouseMove(ByVal formToMove As Control, ByVal e As System.Windows.Forms.MouseEventArgs)
            Dim cMovement As New Size(_winLocation)

            cMovement.Width = e.X - _winLocation.X
            cMovement.Height = e.Y - _winLocation.Y
            formToMove.Location = Point.Add(formToMove.Location, cMovement)
        End Sub

    End Class
End Namespace
