' Provides a base form that installs the dispatcher exception hook on load, plus shared helpers
' for custom painting and for dragging controls. FillControlWithBorder picks a fill colour: either
' the caller's colour, or the current thread's "ThemeColour" named data slot with a fixed default.
' It derives a lighter shade and a darker border from that colour, paints a vertical gradient and
' a border path into a bitmap, and sets the bitmap as the control's background image. The shared
' _FillColour field is reset at the end of FillControlWithBorder and GetShade. MouseDown must run
' before MouseMove or MouseUp, since both measure from the point it stores.
Imports System.Threading

Namespace Prilelia.Excelerator.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class ExceleratorBaseExHandlingForm
    Inherits Windows.Forms.Form

    Private Sub OnForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ExceptionHandler.SetHandleExceptions()
    End Sub

End Class


Public Class CustomDraw

    Friend Shared _FillColour As Color
    Private Shared WinLocation As Point

    Public Shared Sub FillControlWithBorder(ControlToDraw As Control, ByVal UseCustomColour As Boolean, ByVal DrawOnlyBorder As Boolean, Optional ByVal Radius As Integer = 0, Optional CustomColour As Object = Nothing)

        ' The rectangle is one pixel smaller than the control so the right and bottom border lines
        ' land inside the bitmap, and it is then shrunk by the control's padding.
        Dim ReqRect As RectangleF = AdjustRect(New Rectangle(0, 0, ControlToDraw.Width - 1, ControlToDraw.Height - 1), ControlToDraw.Padding)
        Dim BorderColour As Color
        Dim GradBrush As Brush
        Dim Bmpx As Bitmap = New Bitmap(ControlToDraw.Width, ControlToDraw.Height)
        Dim DrawingArea As Graphics = Graphics.FromImage(Bmpx)
        Dim ShadeColour As Color = Nothing
        Dim Pen As Pen

        Try

            If UseCustomColour Then

                _FillColour = CType(CustomColour, Color)

            Else

                If Thread.GetData(Thread.GetNamedDataSlot("ThemeColour")) Is Nothing Then
                    _FillColour = Color.FromArgb(6, 61, 124)
                Else
                    _FillColour = DirectCast(Thread.GetData(Thread.GetNamedDataSlot("ThemeColour")), Color)
                End If

            End If

        Catch ex As Exception
            ' Any failure while picking the colour, such as a slot value that is not a Color,
            ' falls back to light blue.
            _FillColour = Color.LightBlue
        End Try

        ShadeColour = GetShadeColour(_FillColour)
        BorderColour = GetBorderColour(_FillColour)


        'Create the Pen for Graph Drawing - Partially Transparent.
        Pen = New Pen(BorderColour, 1.0F)
        ' Inset alignment places the border stroke inside the path outline rather than centred on
        ' it.
        Pen.Alignment = Drawing2D.PenAlignment.Inset

        DrawingArea.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        ' When only the border is drawn, the new bitmap stays transparent apart from the outline.
        If Not DrawOnlyBorder Then
            'First, Draw the gradient panel
            GradBrush = New Drawing2D.LinearGradientBrush(ReqRect, _FillColour, ShadeColour, Drawing2D.LinearGradientMode.Vertical)
            Using GradPath As Drawing2D.GraphicsPath = GetRoundedRectPath(ReqRect, Radius)
                DrawingArea.FillPath(GradBrush, GradPath)
            End Using
            GradBrush.Dispose()
        End If
        'Now add the border - its easier like that
        Using BorderPath As Drawing2D.GraphicsPath = GetRoundedRectPath(ReqRect, Radius)
            DrawingArea.DrawPath(Pen, BorderPath)
        End Using
        Pen.Dispose()

        Try
            ' The old background image is disposed only after the new one is assigned, so the
            ' control never holds a disposed image, and errors during the swap are ignored.
            Dim OldImage As Image = ControlToDraw.BackgroundImage
            ControlToDraw.BackgroundImage = Bmpx
            If OldImage IsNot Nothing Then OldImage.Dispose()

        Catch ex As Exception

        Finally
            GradBrush = Nothing
            DrawingArea.Dispose()
            Bmpx = Nothing
            _FillColour = Nothing
            ShadeColour = Nothing
        End Try
    End Sub

    Private Function GetThemeColour(CustomColour As System.Drawing.Color) As Color
        Dim Col As Color
        Return Col
    End Function


    Public Shared Function SetFormIcon() As Icon
        Return My.Resources.DesktopIcon
    End Function

    Public Shared Function ConvertFromIconToBMP() As Bitmap
        Dim bm As Bitmap = My.Resources.Final.ToBitmap

        bm.MakeTransparent(Color.White)

        Return bm
    End Function

    ''' <summary>
    ''' Uses the same slot lookup and default as FillControlWithBorder; if the lookup throws,
    ''' execution leaves the Catch and the function returns the default Color.
    ''' </summary>
    Public Shared Function GetShade() As Color
        Try
            If Thread.GetData(Thread.GetNamedDataSlot("ThemeColour")) Is Nothing Then
                _FillColour = Color.FromArgb(6, 61, 124)
            Else
                _FillColour = DirectCast(Thread.GetData(Thread.GetNamedDataSlot("ThemeColour")), Color)
            End If

            Return GetShadeColour(_FillColour)

        Catch ex As Exception

        Finally
            _FillColour = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each channel is raised by 80 and capped at 255, so the default (6, 61, 124) gives (86, 141,
    ''' 204), the lighter end of the gradient.
    ''' </summary>
    Private Shared Function GetShadeColour(ThemeColour As Color) As System.Drawing.Color
        Dim NewBlue As Integer
        Dim NewGreen As Integer
        Dim NewRed As Integer

        NewBlue = CInt(IIf(ThemeColour.R + 80 > 255, 255, ThemeColour.R + 80))
        NewGreen = CInt(IIf(ThemeColour.G + 80 > 255, 255, ThemeColour.G + 80))
        NewRed = CInt(IIf(ThemeColour.B + 80 > 255, 255, ThemeColour.B + 80))

        Return Color.FromArgb(NewBlue, NewGreen, NewRed)
    End Function

    ''' <summary>
    ''' Only the strongest channel is lowered by 50, clamped at zero, with ties going to red and
    ''' then green, while a grey lowers all three. For (6, 61, 124) blue is strongest, giving (6,
    ''' 61, 74), and grey (30, 30, 30) becomes black.
    ''' </summary>
    Private Shared Function GetBorderColour(ThemeColour As Color) As Color
        Dim R As Integer = ThemeColour.R
        Dim G As Integer = ThemeColour.G
        Dim B As Integer = ThemeColour.B

        If R = G AndAlso R = B Then
            'Colour is grey - can't use GetBrightness here so set all three colours to the same shade
            If R - 50 < 0 Then
                R = 0
                G = 0
                B = 0
            Else
                R = R - 50
                G = G - 50
                B = B - 50
            End If

        ElseIf R >= G AndAlso R >= B Then
            'R is true value
            If R - 50 < 0 Then
                R = 0
            Else
                R = R - 50
            End If
        ElseIf G >= R AndAlso G >= B Then
            'G is true value
            If G - 50 < 0 Then
                G = 0
            Else
                G = G - 50
            End If
        ElseIf B >= R AndAlso B >= G Then
            'B is true value
            If B - 50 < 0 Then
                B = 0
            Else
                B = B - 50
            End If
        End If

        Return Color.FromArgb(R, G, B)
    End Function

    ''' <summary>
    ''' Each corner is a quarter arc inside a square whose side is twice the radius, added clockwise
    ''' from the top left, and CloseFigure joins the straight edges between the arcs. A radius of
    ''' zero gives a plain rectangle.
    ''' </summary>
    Private Shared Function GetRoundedRectPath(ByVal BaseRect As RectangleF, ByVal CornerRadius As Integer) As Drawing2D.GraphicsPath
        Dim Gp As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath
        Dim Radius As RectangleF

        If CornerRadius = 0 Then
            Gp.AddRectangle(BaseRect)
        Else
            'Top Left Corner
            With Gp
                Radius = New RectangleF(BaseRect.Location, New SizeF(CornerRadius * 2, CornerRadius * 2))
                .AddArc(rect:=Radius, startAngle:=180, sweepAngle:=90)

                'Top Right Corner
                Radius.X = BaseRect.Right - (CornerRadius * 2)
                .AddArc(rect:=Radius, startAngle:=270, sweepAngle:=90)

                'Bottom Right Corner
                Radius.Y = BaseRect.Bottom - (CornerRadius * 2)
                .AddArc(rect:=Radius, startAngle:=0, sweepAngle:=90)

                'Bottom Left Corner
                Radius.X = BaseRect.Left
                .AddArc(rect:=Radius, startAngle:=90, sweepAngle:=90)

                .CloseFigure()
            End With
        End If
        Return Gp
    End Function

    ''' <summary>
    ''' Rectangle is a structure passed by value, so the caller's rectangle is unchanged. For
    ''' example, a 99-wide rectangle with 5 pixels of padding on each side becomes 89 wide, starting
    ''' at x = 5.
    ''' </summary>
    Private Shared Function AdjustRect(BaseRect As Rectangle, Pad As Padding) As Rectangle

        With BaseRect
            .Width -= Pad.Horizontal()
            .Height -= Pad.Vertical()
            .Offset(Pad.Left, Pad.Top)
        End With
        Return BaseRect
    End Function

    Public Shared Sub MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        WinLocation = e.Location
    End Sub

    ''' <summary>
    ''' Moves the control by the pointer's offset from the stored press point. Because the event
    ''' location is relative to the control, moving it puts the pointer back over the same spot, so
    ''' repeated calls follow the mouse.
    ''' </summary>
    Public Shared Sub MouseUp(FormToMove As Control, e As System.Windows.Forms.MouseEventArgs)
        Dim diffSize As New Size(WinLocation)

        diffSize.Width = e.X - WinLocation.X
        diffSize.Height = e.Y - WinLocation.Y

        FormToMove.Location = Point.Add(FormToMove.Location, diffSize)
    End Sub

    ''' <summary>
    ''' Uses the same offset logic as MouseUp; nothing here checks the mouse button, so every call
    ''' moves the control.
    ''' </summary>
    Public Shared Sub MouseMove(FormToMove As Control, e As System.Windows.Forms.MouseEventArgs)
        Dim diffSize As New Size(WinLocation)

        diffSize.Width = e.X - WinLocation.X
        diffSize.Height = e.Y - WinLocation.Y

        FormToMove.Location = Point.Add(FormToMove.Location, diffSize)
    End Sub

End Class
End Namespace
