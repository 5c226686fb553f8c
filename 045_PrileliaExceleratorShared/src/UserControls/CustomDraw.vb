' Paints Windows Forms controls by drawing a vertical gradient fill and a one-pixel inset border,
' with square or rounded corners, into a bitmap that becomes the control's background image. The
' base colour comes from a caller's colour, from the calling thread's "ThemeColour" named data
' slot, or from a fixed dark blue fallback, and the lighter shade and darker border are derived
' from it. The shared _FillColour holds that base colour only while FillControlWithBorder or
' GetShade runs and is reset before they return. The drag helpers share WinLocation, so MouseDown
' must run before MouseMove or MouseUp can move a control correctly.
Imports System.Drawing.Drawing2D
Imports System.Threading

Namespace Prilelia.Excelerator.Shared.UserControls
Public Class CustomDraw
    Friend Shared _FillColour As Drawing.Color     'Get the user set colours for this application - application safe.
    ''' <summary>
    ''' Grab point in the control's own coordinates, written by MouseDown and read by MouseMove and
    ''' MouseUp; one value is shared by every control using these helpers.
    ''' </summary>
    Private Shared WinLocation As Point             'Cretae a global varialbe tht doesnt disappear once the proc is finished - WinLocation

    Public Shared Sub FillControlWithBorder(ControlToDraw As Control, UseCustomColour As Boolean, DrawOnlyBorder As Boolean, Optional Radius As Integer = 0, Optional CustomColour As Object = Nothing)
        Dim offsetRect As RectangleF
        Dim fillBrush As Brush
        Dim buttonImage As Bitmap
        Dim brushGraphic As Graphics
        Dim shadeColour As Color
        Dim borderColour As Color
        Dim framePen As Pen

        ' The rectangle is one pixel smaller than the control so the border's right and bottom
        ' edges stay inside the bitmap, then padding shrinks it: a 100x30 control with padding 2
        ' gives (0,0,99,29), then width 95, height 25 at (2,2).
        offsetRect = AdjustRect(New Rectangle(0, 0, (ControlToDraw.Width - 1), (ControlToDraw.Height - 1)), ControlToDraw.Padding)
        buttonImage = New Bitmap(ControlToDraw.Width, ControlToDraw.Height)
        brushGraphic = Graphics.FromImage(buttonImage)

        Try
            'If some knob is trying to use the 'their' own colour then ensure that we use that.
            'else use the system colour
            If (UseCustomColour) Then
                ' A value that cannot convert to a Color throws here and falls through to
                ' LightBlue.
                _FillColour = CustomColour
            ElseIf (Thread.GetData(Thread.GetNamedDataSlot("ThemeColour")) Is Nothing) Then
                _FillColour = Color.FromArgb(06, 61, 124)
            Else
                _FillColour = Thread.GetData(Thread.GetNamedDataSlot("ThemeColour"))
            End If
        Catch ex As Exception
            _FillColour = Color.LightBlue
        End Try

        ' With the default (6,61,124), the shade is (86,141,204) and the border is (6,61,74).
        shadeColour = GetShadeColour(_FillColour)
        borderColour = GetBorderColour(_FillColour)

        framePen = New Pen(borderColour, 1)
        ' Inset keeps the stroke inside the path so the outline is not clipped at the bitmap edge.
        framePen.Alignment = PenAlignment.Inset

        With brushGraphic
            .SmoothingMode = SmoothingMode.AntiAlias

            If Not DrawOnlyBorder Then
                'fill the control
                fillBrush = New LinearGradientBrush(offsetRect, _FillColour, shadeColour, LinearGradientMode.Vertical)
                Using fillPath As GraphicsPath = GetRoundedRectPath(offsetRect, Radius)
                    .FillPath(fillBrush, fillPath)
                End Using
            End If

            'draw the border
            Using borderPath As GraphicsPath = GetRoundedRectPath(offsetRect, Radius)
                .DrawPath(framePen, borderPath)
            End Using
        End With

        'assign the image to the control background
        Try
            ' The bitmap is handed to the control and not disposed in Finally, because the control
            ' goes on displaying it.
            ControlToDraw.BackgroundImage = buttonImage
        Catch ex As Exception
            ' This will stop the program from crashing. The Control - NVChecker is too big -> whatever!
        Finally
            If fillBrush IsNot Nothing Then fillBrush.Dispose()
            fillBrush = Nothing
            framePen.Dispose()
            brushGraphic.Dispose()
            buttonImage = Nothing

            _FillColour = Nothing
            shadeColour = Nothing
        End Try
    End Sub

    Private Function GetThemeColour(ByVal CustomColour As Color) As Color
    End Function

    Public Shared Function SetFormIcon() As System.Drawing.Icon
        Return My.Resources.Resources.Excelerator
    End Function

    Public Shared Function ConvertFromIconToBMP() As System.Drawing.Bitmap
        Dim Bmpimage As System.Drawing.Bitmap
        ' White pixels become transparent so the icon's white background disappears.
        Bmpimage = My.Resources.Resources.Final.ToBitmap()
        Bmpimage.MakeTransparent(Color.White)
        Return Bmpimage
    End Function

    ''' <summary>
    ''' Picks the base colour the same way as FillControlWithBorder, minus the custom override, and
    ''' returns its lighter shade; if anything throws, the default Color is returned.
    ''' </summary>
    Public Shared Function GetShade() As Color
        Try
            If (Thread.GetData(Thread.GetNamedDataSlot("ThemeColour")) Is Nothing) Then
                _FillColour = Color.FromArgb(06, 61, 124)
            Else : _FillColour = Thread.GetData(Thread.GetNamedDataSlot("ThemeColour"))
            End If

            GetShade = GetShadeColour(_FillColour)

        Catch ex As Exception
            'Keep this as nothing
        Finally
            _FillColour = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds 80 to each channel, capped at 255, and always returns a fully opaque colour:
    ''' (200,61,124) becomes (255,141,204).
    ''' </summary>
    Private Shared Function GetShadeColour(ByVal ThemeColour As Color) As Color
        Dim r As Integer
        Dim g As Integer
        Dim b As Integer

        'The shade should be lighter than the main color so increase the base values -> can exceeed a max of 255
        r = IIf(ThemeColour.R + 80 > 255, 255, ThemeColour.R + 80)
        g = IIf(ThemeColour.G + 80 > 255, 255, ThemeColour.G + 80)
        b = IIf(ThemeColour.B + 80 > 255, 255, ThemeColour.B + 80)

        GetShadeColour = Color.FromArgb(r, g, b)
    End Function

    ''' <summary>
    ''' Greys lose 50 on every channel, floored at black, so (40,40,40) becomes (0,0,0); other
    ''' colours lose 50 only on their strongest channel, with ties going to red first, then green.
    ''' </summary>
    Private Shared Function GetBorderColour(ByVal ThemeColour As Color) As Color
        Dim r As Integer = ThemeColour.R
        Dim g As Integer = ThemeColour.G
        Dim b As Integer = ThemeColour.B

        If r = g AndAlso r = b Then
            If r - 50 < 0 Then
                r = 0
                g = 0
                b = 0

            Else : r -= 50 : g -= 50 : b -= 50 'If the colour is black, white or grey
            End If

        Else
            If (r >= g AndAlso r >= b) Then

                If r - 50 < 0 Then r = 0 Else r -= 50
            ElseIf (g >= r AndAlso g >= b) Then

                If g - 50 < 0 Then g = 0 Else g -= 50
            ElseIf (b >= r AndAlso b >= g) Then

                If b - 50 < 0 Then b = 0 Else b -= 50
            End If
        End If

        Return Color.FromArgb(r, g, b)
    End Function

    ''' <summary>
    ''' Radius 0 gives a plain rectangle; otherwise four quarter arcs of diameter 2×radius run
    ''' clockwise from the top left, and the path joins them with straight edges.
    ''' </summary>
    Private Shared Function GetRoundedRectPath(ByVal BaseRect As RectangleF, ByVal CornerRadius As Integer) As GraphicsPath
        Dim roundedRect As New GraphicsPath()

        If CornerRadius = 0 Then
            roundedRect.AddRectangle(BaseRect)
        Else
            Dim diameter As Integer = CornerRadius * 2
            Dim ArcRect As New RectangleF(BaseRect.Location, New SizeF(diameter, diameter))

            With roundedRect
                'top left corner
                .AddArc(ArcRect, 180, 90)
                ' For rect (2,2,95,25) and radius 5, the arcs sit at x 2 and 87 and y 2 and 17.
                ArcRect.X = BaseRect.Right - diameter
                'top right corner
                .AddArc(ArcRect, 270, 90)
                ArcRect.Y = BaseRect.Bottom - diameter
                'bottom right corner
                .AddArc(ArcRect, 0, 90)
                ArcRect.X = BaseRect.Left
                'bottom left corner
                .AddArc(ArcRect, 90, 90)

                .CloseFigure()
            End With
        End If

        Return roundedRect
    End Function

    ''' <summary>
    ''' Rectangle is a value type, so changing the parameter leaves the caller's rectangle
    ''' untouched.
    ''' </summary>
    Private Shared Function AdjustRect(ByVal BaseRect As Rectangle, ByVal Pad As Padding) As Rectangle
        BaseRect.Width -= Pad.Horizontal
        BaseRect.Height -= Pad.Vertical
        BaseRect.Offset(Pad.Left, Pad.Top)

        Return BaseRect
    End Function

    Public Shared Sub MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Location is relative to the control, not the screen.
        WinLocation = e.Location
    End Sub

    ''' <summary>
    ''' Shifts the control by the pointer's offset from the grab point; grabbed at (10,5) and
    ''' released at (14,8), the control moves by (4,3).
    ''' </summary>
    Public Shared Sub MouseUp(ByVal FormToMove As Control, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim TmpSize As New Size(WinLocation)
        TmpSize.Width = e.X - WinLocation.X
        TmpSize.Height = e.Y - WinLocation.Y
        FormToMove.Location = Point.Add(FormToMove.Location, TmpSize)
    End Sub

    ''' <summary>
    ''' Because the control moves with the pointer, the pointer sits back at the grab point after
    ''' each shift, so repeated calls track the drag without drifting.
    ''' </summary>
    Public Shared Sub MouseMove(ByVal FormToMove As Control, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim TmpSize As New Size(WinLocation)
        TmpSize.Width = e.X - WinLocation.X
        TmpSize.Height = e.Y - WinLocation.Y
        FormToMove.Location = Point.Add(FormToMove.Location, TmpSize)
    End Sub

End Class
End Namespace
