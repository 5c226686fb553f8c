' A borderless settings window that shapes itself on its first paint and can be dragged by its
' title panel or label. Painting, the hover highlight on the close area and dragging are handed to
' CustomDraw's shared methods. Mouse down, move and up on Panel1 or lblTitle are forwarded to
' CustomDraw, each only for the left mouse button.
Option Explicit On
Option Strict On
Imports Prilelia.Excelerator.Forms

Public Class GeneralSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Ensures the border removal and shaping in PaintControl run once, on the first paint, rather
    ''' than on every repaint.
    ''' </summary>
    Private isDone As Boolean = False

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Private Sub PaintControl(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If Not isDone Then
            isDone = True
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None

            ' The title panel is filled first, then the whole form is given corners of size 5.
            CustomDraw.FillControlWithBorder(Me.Panel1, False, False, 0, Nothing)
            'sets shape of the form to round
            CustomDraw.FillControlWithBorder(Me, False, True, 5, Nothing)

        End If
    End Sub

#Region "Closing Form"
    Private Sub grpClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel3.Click, picClose.Click

    End Sub

    Private Sub grpClose_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel3.MouseEnter, picClose.MouseEnter
        ' The hover highlight is undone by grpClose_MouseLeave, which clears this panel's
        ' background image and colour.
        CustomDraw.FillControlWithBorder(Me.Panel3, True, False, 5, System.Drawing.Color.DarkRed)

    End Sub
    Private Sub grpClose_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel3.MouseLeave, picClose.MouseLeave
        Panel3.BackgroundImage = Nothing
        Me.Panel3.BackColor = Drawing.Color.Transparent
    End Sub
#End Region

#Region "Dragging Form Logic"

    Private Sub Panel1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseDown, lblTitle.MouseDown
        ' The flags enum's text equals "Left" only when the left button is held alone; for
        ' example, left plus right gives "Left, Right" and is ignored.
        If String.Compare(System.Windows.Forms.Control.MouseButtons.ToString, "Left") = 0 Then
            CustomDraw.MouseDown(sender, e)
        End If
    End Sub

    Private Sub Panel1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseMove, lblTitle.MouseMove
        If String.Compare(System.Windows.Forms.Control.MouseButtons.ToString, "Left") = 0 Then
            CustomDraw.MouseMove(Me, e)
        End If
    End Sub

    Private Sub Panel1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseUp, lblTitle.MouseUp
        ' Reads e.Button, the button that raised this event, rather than the shared button state
        ' used on down and move.
        If String.Compare(e.Button.ToString, "Left") = 0 Then
            CustomDraw.MouseUp(Me, e)
        End If
    End Sub
#End Region

End Class
