' A user control that shows an error message with optional detail and reports the user's choices
' back to its host through delegate properties. The host assigns OKSelectedHandler, which the
' close button calls, and ButtonClickedHandler, which each button built by AddButton calls with
' its Id. ShowDetail collapses or expands table rows and then resizes the control to the table's
' new height. HelpSection feeds InternalShowHelp, which both the designer help button and the icon
' button from ShowHelpButton call.
Imports System.Drawing
Imports Prilelia.DTO.Base


Namespace Prilelia.Excelerator.UserControls
Public Class ErrorDisplay

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Delegate Sub OKSelectedDelegate()

    ''' <summary>
    ''' Called with no arguments when the close button is clicked; if it is unset, the click does
    ''' nothing.
    ''' </summary>
    Public Property OKSelectedHandler As OKSelectedDelegate
    ''' <summary>
    ''' Appended to the help page path; when it is blank, the help buttons do nothing.
    ''' </summary>
    Property HelpSection As String

    Private Sub cmdEmail_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEmail.Click
        ' These stay late-bound Object variables, so the mail client is reached through COM
        ' automation and its members are resolved at run time.
        Dim OutlookApp As Object
        Dim ns As Object
        Dim dest As Object
        Dim newMail As Object

        Try
            OutlookApp = CreateObject("Outlook.Application")

        Catch exp As Exception
            ' Only the creation of the automation object is guarded; errors from logon, item
            ' creation or sending are not caught here.
            MsgBox("Sorry - Cannot create Outlook", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical)
            Exit Sub
        End Try
        ns = OutlookApp.GetNamespace("MAPI")

        ns.Logon()

        newMail = OutlookApp.CreateItem(0)
        newMail.To = "support@vendor.example"
        newMail.Subject = "Excelerator Error Message"
        ' The body combines the error number label, the main message and the extended text, so the
        ' mail carries the same content the user sees.
        newMail.Body = lblLineOrErrorNumber.Text & vbCrLf & "Error message:" & vbCrLf & txtMainMessage.Text & vbCrLf & "Extended message:" & vbCrLf & txtExtra.Text

        ' Late binding ignores case, so this calls the item's Send method. The mail goes out
        ' without being shown to the user first.
        newMail.sEnd()
        newMail = Nothing

        MsgBox("Email Sent", MsgBoxStyle.MsgBoxSetForeground, "Email")

        ns.Logoff()

        ns = Nothing
        OutlookApp = Nothing

    End Sub


    ''' <summary>
    ''' Raised through the backing field of OKSelectedHandler, so the host decides what closing
    ''' means.
    ''' </summary>
    Private Sub BtnCloseClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnClose.Click
        If _OKSelectedHandler IsNot Nothing Then
            _OKSelectedHandler.Invoke()
        End If
    End Sub

    Private Sub cmdShowDetail_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        If txtExtra.Visible = False Then
            ShowDetail(True)
        Else
            ShowDetail(False)
        End If

    End Sub

    ''' <summary>
    ''' Rows are looked up by the control they hold, not by fixed index, so rearranging the table in
    ''' the designer does not break this. Showing autosizes the extra row and gives the email row
    ''' the email panel's height. Hiding sets both rows to zero height.
    ''' </summary>
    Sub ShowDetail(ByRef bShow As Boolean)
        SuspendLayout()

        Dim rowExtra = TableLayoutPanel1.GetRow(txtExtra)
        Dim rowEmail = TableLayoutPanel1.GetRow(pnlEmailButtons)
        Dim rowContext = TableLayoutPanel1.GetRow(txtContext)
        Dim rowErr = TableLayoutPanel1.GetRow(lblErr)

        SuspendLayout()
        TableLayoutPanel1.SuspendLayout()
        If bShow Then

            TableLayoutPanel1.RowStyles(rowExtra) = New RowStyle(SizeType.AutoSize)
            TableLayoutPanel1.RowStyles(rowEmail) = New RowStyle(SizeType.Absolute, pnlEmailButtons.Size.Height)

        Else
            TableLayoutPanel1.RowStyles(rowExtra) = New RowStyle(SizeType.Absolute, 0)
            TableLayoutPanel1.RowStyles(rowEmail) = New RowStyle(SizeType.Absolute, 0)

        End If

        ' The context row depends only on whether context text exists, not on bShow, so blank
        ' context stays collapsed in both modes.
        If String.IsNullOrWhiteSpace(txtContext.Text) Then
            TableLayoutPanel1.RowStyles(rowContext) = New RowStyle(SizeType.Absolute, 0)

        Else
            TableLayoutPanel1.RowStyles(rowContext) = New RowStyle(SizeType.AutoSize)

        End If

        TableLayoutPanel1.ResumeLayout()
        ' The width is fixed and the height follows the table. For example, a table 200 pixels
        ' high gives a control of 452 by 203.
        Size = New Size(452, TableLayoutPanel1.Size.Height + 3)
        txtMainMessage.SelectionLength = 0
        ResumeLayout(False)
        ResumeLayout()

    End Sub


    Public Delegate Sub SelectedDelegate(ByVal id As String)

    ''' <summary>
    ''' Receives the clicked button's Name, which AddButton sets to the option's Id.
    ''' </summary>
    Property ButtonClickedHandler As SelectedDelegate

    ''' <summary>
    ''' offset is the x position in pnlButtons and y is always 2. Each button is 80 wide, so the
    ''' caller must space offsets at least 80 apart. Only the Ids "OK" and "Cancel" get an icon.
    ''' </summary>
    Public Overridable Sub AddButton(ByVal warningOption As WarningOption, ByVal offset As Integer)
        Dim btnOk As New Button()

        pnlButtons.Controls.Add(btnOk)
        btnOk.BackColor = SystemColors.Control
        btnOk.Cursor = Cursors.Default
        btnOk.Font = New Font("Tahoma", 9.75!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        btnOk.ForeColor = SystemColors.ControlText
        btnOk.Size = New Size(80, 25)

        If warningOption.Id = "OK" Then
            btnOk.Image = My.Resources.answer_good16
            btnOk.ImageAlign = ContentAlignment.MiddleLeft
            btnOk.TextAlign = ContentAlignment.MiddleRight
        ElseIf warningOption.Id = "Cancel" Then
            btnOk.Image = My.Resources.close
            btnOk.ImageAlign = ContentAlignment.MiddleLeft
            btnOk.TextAlign = ContentAlignment.MiddleRight

        End If

        btnOk.Location = New Point(offset, 2)
        btnOk.Name = warningOption.Id
        btnOk.RightToLeft = RightToLeft.No
        btnOk.TabIndex = 4
        ' Falls back to the Id when no override text is given, so an option with Id "OK" and blank
        ' override text shows "OK".
        btnOk.Text = If(String.IsNullOrWhiteSpace(warningOption.OverrideText), warningOption.Id, warningOption.OverrideText)
        btnOk.UseVisualStyleBackColor = False
        btnOk.Visible = True

        AddHandler btnOk.Click, AddressOf ButtonClicked
    End Sub

    Private Sub ButtonClicked(ByVal sender As Object, ByVal e As EventArgs)

        If ButtonClickedHandler Is Nothing Then
            Return
        End If

        ' The cast holds because this handler is attached only to buttons made in AddButton.
        ButtonClickedHandler.Invoke(DirectCast(sender, Button).Name)
    End Sub

    Private Sub ErrorDisplay_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
    Dim IsDone As Boolean = False

    Private Sub frmErrMessage_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint

        If Not IsDone Then
            IsDone = True

        End If
    End Sub

    ''' <summary>
    ''' Handles Show Detail checkbox click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub chkShowDetail_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowDetail.CheckedChanged

        With chkShowDetail
            ShowDetail(.Checked)
        End With


    End Sub

    ''' <summary>
    ''' Handles Copy of Error to Clipboard
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnCopy.Click
        ' Copies the main and extended messages, but not the error number or context.
        Clipboard.SetText(txtMainMessage.Text & vbCrLf & txtExtra.Text)
    End Sub


    ''' <summary>
    ''' Overridable so that derived controls can replace how help is shown.
    ''' </summary>
    Protected Overridable Sub InternalShowHelp()
        If Not String.IsNullOrWhiteSpace(HelpSection) Then
            Process.Start(New ProcessStartInfo("http://www.vendor.example/excelerator-help/Errors/" & HelpSection))
        End If
    End Sub

    ''' <summary>
    ''' Handles Help button click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        InternalShowHelp()
    End Sub
    ''' <summary>
    '''  Adds an extra style help button to top left of pnlbutton
    ''' <remarks>Derived classes can override InternalShowHelp()</remarks>
    ''' </summary>
    Public Sub ShowHelpButton()
        ' Swaps the designer help button for a 30-pixel icon at x 10 in pnlButtons. Buttons placed
        ' at offsets below 40 would overlap it.
        pnlErrorNumber.Controls.Remove(Me.btnHelp)

        btnHelp.Visible = False

        Dim btnHelpIco As New Button() With {
            .Image = My.Resources.helpIco1
            }
        btnHelpIco.Size = New Size(30, 30)
        btnHelpIco.BackColor = Color.Transparent
        btnHelpIco.FlatStyle = FlatStyle.Flat
        btnHelpIco.FlatAppearance.BorderSize = 0
        btnHelpIco.FlatAppearance.MouseDownBackColor = Color.Transparent
        btnHelpIco.FlatAppearance.MouseOverBackColor = Color.Transparent

        pnlButtons.Controls.Add(btnHelpIco)
        btnHelpIco.Anchor = AnchorStyles.Left
        btnHelpIco.Location = New Point(10, 0)
        btnHelpIco.Cursor = Cursors.Hand

        AddHandler btnHelpIco.Click, Sub() InternalShowHelp()

    End Sub
End Class
End Namespace
