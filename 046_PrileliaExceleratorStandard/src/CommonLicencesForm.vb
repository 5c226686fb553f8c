Imports Prilelia.Excelerator.Forms
Imports System.Windows.Forms.Integration
Imports System.Windows

Public Class CommonLicencesForm

    Public Property Caption As String
        Get
            Return lblTitle.Text
        End Get
        Set(value As String)
            lblTitle.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Each call adds another host to pnlContent and blocks until the dialog closes.
    ''' </summary>
    Public Sub Display(wpfControlToDisplay As UIElement)

        ' create a new host for our wpf user control
        pnlContent.AutoScroll = True
        Dim host As New Integration.ElementHost()
        host.Dock = DockStyle.Fill
        ' A WPF element can have only one parent, so the control passed in must not already be
        ' hosted elsewhere.
        host.Child = wpfControlToDisplay
        host.AutoSize = True

        ' Add host to the form panel
        pnlContent.Controls.Add(host)

        ' Show the Form Modal Dialog
        ShowDialog()

    End Sub

    Private Sub frmLic_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The window text is copied once, on load, so Caption must be set before Display for the
        ' two to match.
        Me.Text = lblTitle.Text
        Icon = Forms.CustomDraw.SetFormIcon()
        picIcon.Image = Forms.CustomDraw.SetFormIcon().ToBitmap()
    End Sub
    Public Sub mnuAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
    End Sub
    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Me.Close()
    End Sub
    Dim isDone As Boolean = False
    ''' <summary>
    ''' Paint the form so that it looks pretty
    ''' </summary>
    ''' <param name="sender">Calling control</param>
    ''' <param name="e">Args: Graphics</param>
    ''' <remarks>Called from a Paint Event</remarks>
    Private Sub PaintControl(sender As Object, e As PaintEventArgs) Handles Me.Paint

        ' Paint fires on every repaint, so this flag limits the border change and frame drawing to
        ' the first paint of this form instance. Until then the designer's FixedSingle border is
        ' still in effect.
        If Not isDone Then
            isDone = True

            'Set the Border Style
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None

            'Fill the form's title bar
            Forms.CustomDraw.FillControlWithBorder(Me.Panel1, False, False, 0, Nothing)

            ' Draw the form's border
            Forms.CustomDraw.FillControlWithBorder(Me, False, True, 5, Nothing)
        End If

    End Sub


    ''' <summary>
    ''' Handles the Click event of the close button layer
    ''' </summary>
    ''' <param name="sender">Calling control</param>
    ''' <param name="e">Event Args</param>
    ''' <remarks>Closes the form that is showing the control</remarks>
    Private Sub grpClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel3.Click, picClose.Click
        ' On a dialog shown with ShowDialog, Close only hides the form, so the caller still owns
        ' its disposal.
        Me.Close()
    End Sub
    ''' <summary>
    ''' Handles the layer MouseEnter event so that image effects can be applied
    ''' </summary>
    ''' <param name="sender">Calling control</param>
    ''' <param name="e">Event Args</param>
    ''' <remarks>Adds a dark red border to indicate hover action to user</remarks>
    Private Sub grpClose_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel3.MouseEnter, picClose.MouseEnter
        Forms.CustomDraw.FillControlWithBorder(Me.Panel3, True, False, 5, Color.DarkRed)
    End Sub
    ''' <summary>
    ''' Handles the layer MouseLeave event so that image effects can be applied
    ''' </summary>
    ''' <param name="sender">Calling control</param>
    ''' <param name="e">Event Args</param>
    ''' <remarks>Removes the background image and border to indicate hover action has ended to user</remarks>
    Private Sub grpClose_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Panel3.MouseLeave, picClose.MouseLeave
        ' Both Panel3 and picClose raise enter and leave. Moving from the panel onto the image
        ' clears the highlight and then redraws it.
        Me.Panel3.BackgroundImage = Nothing
        Me.Panel3.BackColor = Color.Transparent
    End Sub
    ''' <summary>
    ''' Handles the MouseDown Event on the panel so that form movement can be initiated
    ''' </summary>
    ''' <param name="sender">Calling control</param>
    ''' <param name="e">Event Args</param>
    ''' <remarks>Sets the location of the point on which the mouse was clicked</remarks>
    Private Sub Panel1_MouseDown(sender As Object, e As MouseEventArgs) Handles Panel1.MouseDown, lblTitle.MouseDown
        ' Control.MouseButtons is the live button state, not e.Button. The exact match means a
        ' chord such as Left plus Right, which gives "Left, Right", does not start a drag.
        If (String.Compare(Control.MouseButtons.ToString, "Left") = 0) Then
            Forms.CustomDraw.MouseDown(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Handles the MouseMove Event on the panel as the form is being moved
    ''' </summary>
    ''' <param name="sender">Calling control</param>
    ''' <param name="e">Event Args</param>
    ''' <remarks>Calculates the new on screen location of the form based on mouse cursor location</remarks>
    Private Sub Panel1_MouseMove(sender As Object, e As MouseEventArgs) Handles Panel1.MouseMove, lblTitle.MouseMove
        If (String.Compare(Control.MouseButtons.ToString, "Left") = 0) Then
            Forms.CustomDraw.MouseMove(Me, e)
        End If
    End Sub
    ''' <summary>
    ''' Handles the MouseUp Event on the panel so that form movement operation can be ended
    ''' </summary>
    ''' <param name="sender">Calling control</param>
    ''' <param name="e">Event Args: Provides information about which mouse button opr combination is pressed</param>
    ''' <remarks>Ends movement operation and resets the form on screen location</remarks>
    Private Sub Panel1_MouseUp(sender As Object, e As MouseEventArgs) Handles Panel1.MouseUp, lblTitle.MouseUp
        If (String.Compare(e.Button.ToString, "Left") = 0) Then
            Forms.CustomDraw.MouseUp(Me, e)
        End If
    End Sub
End Class
