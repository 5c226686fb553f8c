' Shows a borderless, custom-drawn dialog with the current licence status, built around a licence
' service and configuration passed to the constructor. Display reads the licence record from the
' service into the labels, then opens the form modally. The unlock menu opens an unlock dialog and
' reloads the status when it closes. The first Paint restyles the form once, dragging the title
' panel or label moves the window, and the licence configuration menu opens a form listing the
' machine identifier methods.
Imports Prilelia.API.Types.Licence
Imports Prilelia.Excelerator.Forms
Imports Prilelia.Excelerator.Configuration

Public Class frmLic

    Private _OverrideNotLicensedMessage As String
    Private _ExConfiguration As IExConfiguration
    Private _LicenceService As ILicenceService
    ''' <summary>
    ''' Set on the first Paint so the border styling runs once; later repaints skip it.
    ''' </summary>
    Private isDone As Boolean = False

    Public Property ExConfiguration() As IExConfiguration
       Get
          Return _ExConfiguration
       End Get
       Set(value As IExConfiguration)
          _ExConfiguration = value
       End Set
    End Property

    ''' <summary>
    ''' InitializeComponent has to run first, because the controls it creates are used by the later
    ''' calls.
    ''' </summary>
    Public Sub New(licenceService As ILicenceService, exConfig As IExConfiguration)
       InitializeComponent()
       _LicenceService = licenceService
       Me.ExConfiguration = exConfig
    End Sub
    
    Public Property LicenceService() As ILicenceService
       Get
          Return _LicenceService
       End Get
       Set(ByVal value As ILicenceService)
          _LicenceService = value
       End Set
    End Property


    Public Property OverrideNotLicensedMessage() As String
        Get
            Return _OverrideNotLicensedMessage
        End Get

        Set(ByVal value As String)
            _OverrideNotLicensedMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Hides the expiry date label. Only ShowExpiryDate makes it visible again; the Retail and Demo
    ''' options re-enable Help only.
    ''' </summary>
    Public Sub MenuOptionsOff()

        mnuHelp.Enabled = False
        lblExpiryDate.Visible = False
    End Sub

    Public Sub MenuOptionsRetail()
        mnuHelp.Enabled = True

    End Sub

    Public Sub MenuOptionsDemo()
        mnuHelp.Enabled = True

    End Sub

    Private Sub cmdContinue_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdContinue.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The status is filled in before ShowDialog, because ShowDialog does not return until the form
    ''' closes.
    ''' </summary>
    Public Sub Display()
        DisplayStatus()
        Me.ShowDialog()
    End Sub
    Private Sub DisplayStatus()

        ' Never changed in this method, so the expiry date and its prompt are shown for every
        ' licence state, including an unlicensed one.
        Dim bExpiryDate As Boolean = True
        Dim licenceDto As LicenceDataDTO = LicenceService.GetLicenceDTO
        With licenceDto
            lblTerminalServices.Text = ""
            cmdContinue.Text = "Close"
            cmdContinue.Visible = True
            ' When the product is unlicensed, the message is the last error's text. Otherwise it
            ' shows the demo or full licence wording.
            If Not .IsLicenced Then
                lblMessage.Text = .LastError.ErrorString
            Else
                If .IsDemoLicence Then
                    lblMessage.Text = "Demo licenced product"

                Else
                    lblMessage.Text = "Licenced Product"
                End If
            End If

            ' The record must convert to LicenceInfo to give its ExpiryDate. If it cannot, CType
            ' throws InvalidCastException.
            ShowExpiryDate(bExpiryDate, CType(licenceDto, LicenceInfo).ExpiryDate)
        End With

    End Sub
    ''' <summary>
    ''' The label and its prompt are shown or hidden together. The text is set only when shown, so a
    ''' hidden label keeps its earlier text. The date is formatted in the current culture's short
    ''' date pattern.
    ''' </summary>
    Private Sub ShowExpiryDate(ByRef bShow As Boolean, ByVal expiryDate As Date)
        '' should we show the expiry date 
        lblExpiryDate.Visible = bShow
        lblExpiryDatePrompt.Visible = bShow
        If bShow Then
            lblExpiryDate.Text = expiryDate.ToShortDateString
        End If

    End Sub


    ''' <summary>
    ''' The window caption copies the title label. The icon from CustomDraw serves as the form icon
    ''' and, as a bitmap, as the picture box image.
    ''' </summary>
    Private Sub frmLic_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Me.Text = lblTitle.Text

        Me.Icon = CustomDraw.SetFormIcon()
        Me.picIcon.Image = CustomDraw.SetFormIcon.ToBitmap()


    End Sub

    Public Sub mnuAbout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAbout.Click

    End Sub

    Public Sub mnuExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExit.Click
        Me.Close()


    End Sub

    Public Sub mnuUnlockApp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuUnlockApp.Click
        Dim frmunlck As New frmUnlock(Me.LicenceService)
        frmunlck.ShowDialog()
        ' Reloads the licence after the unlock dialog closes, so a new unlock shows without
        ' reopening this form.
        DisplayStatus()
    End Sub

    Private Sub lblMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblMessage.Click

    End Sub

    Private Sub PaintControl(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If Not isDone Then
            isDone = True
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            CustomDraw.FillControlWithBorder(Panel1, False, False)
            CustomDraw.FillControlWithBorder(Panel2, False, True)
            CustomDraw.FillControlWithBorder(Panel4, False, True, 5)
            CustomDraw.FillControlWithBorder(Me, False, True, 5)
        End If
    End Sub

    Private Sub grpClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picClose.Click, Panel3.Click
        Me.Close()
    End Sub

    Private Sub grpClose_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picClose.MouseEnter, Panel3.MouseEnter
        ' Highlights the close area in dark red while the pointer is over the picture or its
        ' panel.
        CustomDraw.FillControlWithBorder(Panel3, True, False, 5, Color.DarkRed)
    End Sub

    Private Sub grpClose_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picClose.MouseLeave, Panel3.MouseLeave
        ' Clears both the drawn image and the colour, undoing the hover highlight.
        Panel3.BackgroundImage = Nothing
        Panel3.BackColor = Color.Transparent
    End Sub

    Private Sub Panel1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseDown, lblTitle.MouseDown
        ' Matches only when the left button alone is pressed. Pressing left and right together
        ' gives the text "Left, Right", which does not match, so no drag starts.
        If String.Compare(MouseButtons.ToString, "Left") = 0 Then
            CustomDraw.MouseDown(sender, e)
        End If
    End Sub

    Private Sub Panel1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseMove, lblTitle.MouseMove
        If String.Compare(MouseButtons.ToString, "Left") = 0 Then
            ' Passes the form instead of the sender, so the whole window moves whether the panel
            ' or the title label gets the event.
            CustomDraw.MouseMove(Me, e)
        End If
    End Sub

    Private Sub Panel1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseUp, lblTitle.MouseUp
        If String.Compare(MouseButtons.ToString, "Left") = 0 Then
            Call CustomDraw.MouseUp(Me, e)
        End If
    End Sub


    Private Sub LicenceMethod_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LicenceConfiguration.Click
        ' The licence code's machine identifier methods, by their index.
        Dim frmConfig As New frmLicenceMethods(Me.ExConfiguration) With {
            .AvailableAlgorithms = Global.Prilelia.Licence.SystemIdentifierMethod.GetAllSystemIdentifierMethods().ToDictionary(Function(m) m.Index, Function(m) m.TypeDescription & " - " & m.UserHint)}
        ' ToDictionary throws ArgumentException if two methods share an Index. Each value combines
        ' TypeDescription and UserHint with " - ".
        frmConfig.ShowDialog()
    End Sub
End Class
