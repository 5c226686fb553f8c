' Builds and shows a modal, borderless message box sized to its text. ShowMessage creates a
' private instance and calls InternalShowMessage. That method measures the message and title,
' creates the label and icon, and sizes the form from them. It then places buttons relative to
' that final size and shows the dialog. Each button's Click handler stores its DialogResult in
' _result and closes the form, which ends ShowDialog so the result can be returned. The first
' Paint removes the window border and draws the custom frame, and mouse events on the header panel
' and title label are passed to CustomDraw.
Namespace Prilelia.Excelerator.Forms
'===============================================================================
' 20101117 - 2.10.11.29
' Dynamic messagebox with 2D effect
'===============================================================================
Public Partial Class CustomMessage
#Region " Private Definitions "
    Private _title As String = String.Empty
    Private _message As String = String.Empty
    ''' <summary>
    ''' Stays None if the form closes by any means other than a button click, and that None is then
    ''' returned.
    ''' </summary>
    Private _result As DialogResult = DialogResult.None
    ''' <summary>
    ''' Measured message area (text width plus 100) and measured title; the wider of the two sets
    ''' the form width.
    ''' </summary>
    Private _msgSize As Size
    Private _headerSize As Size
    Private _lblMessage As Label
    Private _picMsgIcon As PictureBox
    Private WithEvents CmdOk As Button
    Private WithEvents CmdYes As Button
    Private WithEvents CmdNo As Button
    Private WithEvents CmdCancel As Button
    Private WithEvents CmdAbort As Button
    Private WithEvents CmdRetry As Button
    Private WithEvents CmdIgnore As Button
    ''' <summary>
    ''' Each instance owns its own font, which ShowMessage disposes in its Finally block after the
    ''' form.
    ''' </summary>
    Private ReadOnly _standardFont As Font = New Font("Tahoma", 9.5F, FontStyle.Regular)
    ''' <summary>
    ''' Set on the first paint so the border change and custom fill run once rather than on every
    ''' repaint.
    ''' </summary>
    Private _isDone As Boolean = False
    ''' <summary>
    ''' Buttons in creation order; InternalShowMessage picks the default button from this list by
    ''' index.
    ''' </summary>
    Private ReadOnly _buttons As New System.Collections.Generic.List(Of Button)
#End Region

#Region " Constructor "
    ''' <summary>
    ''' Private, so instances are created only by ShowMessage.
    ''' </summary>
    Private Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' The zero defaults equal MessageBoxIcon.None and MessageBoxDefaultButton.Button1. Any
    ''' exception during layout or display is swallowed and reported as Cancel.
    ''' </summary>
    Private Function InternalShowMessage(ByVal message As String, Optional ByVal title As String = "", Optional ByVal msgIcon As MessageBoxIcon = 0, Optional ByVal msgButtons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal msgDefault As MessageBoxDefaultButton = 0) As DialogResult
        Try
            ' Size is cleared so that the final Width and Height below come only from the measured
            ' content.
            Width = 0
            Height = 0

            _message = message.Trim()
            _title = title.Trim()

            ' With no text at all, a fixed 305x40 area is used and _headerSize stays 0x0, so the
            ' width below becomes 305 + 68 = 373.
            If _message.Length = 0 AndAlso _title.Length = 0 Then
                _msgSize = New Size(305, 40)
                Size = _msgSize
            Else
                ' Both wrap at half the working-area width; on a 1920-pixel-wide area, for
                ' example, text wraps at 960 pixels.
                _msgSize = StringSize(message, CInt((SystemInformation.WorkingArea.Width * 0.5)))
                _headerSize = StringSize(_title, CInt((SystemInformation.WorkingArea.Width * 0.5)))
            End If

            CreateMessage()
            lblTitle.Text = _title
            _lblMessage.Text = message

            ' Capping the width while auto-sizing lets the label grow downward for wrapped lines,
            ' and the refresh makes its new Height available for the form height below.
            _lblMessage.MaximumSize = New Size(_msgSize.Width, 0)
            _lblMessage.AutoSize = True
            _lblMessage.Refresh()
            CreateMessageIcon(msgIcon)

            ' Width and Height must be final before CreateMessageButtons, which positions the
            ' buttons from them. Height is the header panel, plus the taller of the label or the
            ' 35-pixel icon with 26 pixels of padding, plus 64. For example, a 40-pixel panel and
            ' a 60-pixel label give 40 + 86 + 64 = 190.
            Width = (Math.Max(_msgSize.Width, _headerSize.Width) + 68)
            Height = (Panel1.Height + Math.Max((_lblMessage.Height + 26), (_picMsgIcon.Height + 26))) + 64

            CreateMessageButtons(msgButtons)
            ' Button2 maps to index 1 and Button3 to index 2 in _buttons. If that button was not
            ' created, as with Button3 and OK only, no default is set.
            Dim defaultIndex As Integer = If(msgDefault = MessageBoxDefaultButton.Button3, 2, If(msgDefault = MessageBoxDefaultButton.Button2, 1, 0))
            If defaultIndex < _buttons.Count Then ActiveControl = _buttons(defaultIndex)
            ' The label and icon are added only now, after their sizes are final.
            AddToBaseScreen()
            Text = lblTitle.Text 'title
            Icon = CustomDraw.SetFormIcon()
            Me.picIcon.Image = CType(CustomDraw.SetFormIcon().ToBitmap, Image)
            ' Blocks until the form closes; after a Click handler closes it, _result holds that
            ' button's choice.
            ShowDialog()

            Return _result
        Catch
            Return DialogResult.Cancel
        End Try
    End Function

    Private Sub AddToBaseScreen()
        Controls.Add(_picMsgIcon)
        Controls.Add(_lblMessage)
        Refresh()
    End Sub

    Private Sub CreateMessageButtons(ByVal winButtons As MessageBoxButtons)
        ' All buttons share one row at Height - 65 (Height - 52 - 5 - 8 is the same value),
        ' right-aligned at Width - 70, Width - 125 and Width - 180. With Width 373 that gives x =
        ' 303, 248 and 193. Creation order here sets the order in _buttons, and values not listed
        ' create no buttons.
        Select Case winButtons
            Case MessageBoxButtons.AbortRetryIgnore
                CmdAbort = New Button()
                ButtonProperties(CmdAbort, "Abort", New Size(56, 24), New Point(Width - 44 - 136, Height - 52 - 5 - 8))
                CmdRetry = New Button()
                ButtonProperties(CmdRetry, "Retry", New Size(56, 24), New Point(CInt((Width - 125.0)), Height - 52 - 5 - 8))
                CmdIgnore = New Button()
                ButtonProperties(CmdIgnore, "Ignore", New Size(56, 24), New Point(Width - 70, Height - 65))
            Case MessageBoxButtons.OK
                CmdOk = New Button()
                ButtonProperties(CmdOk, "Ok", New Size(56, 24), New Point(Width - 70, Height - 65))
            Case MessageBoxButtons.OKCancel
                CmdOk = New Button()
                ButtonProperties(CmdOk, "Ok", New Size(56, 24), New Point(CInt((Width - 125.0)), Height - 65))
                CmdCancel = New Button()
                ButtonProperties(CmdCancel, "Cancel", New Size(56, 24), New Point(Width - 70, Height - 65))
            Case MessageBoxButtons.RetryCancel
                CmdRetry = New Button()
                ButtonProperties(CmdRetry, "Retry", New Size(56, 24), New Point(CInt((Width - 125.0)), Height - 65))
                CmdCancel = New Button()
                ButtonProperties(CmdCancel, "Cancel", New Size(56, 24), New Point(Width - 70, Height - 65))
            Case MessageBoxButtons.YesNo
                CmdYes = New Button()
                ButtonProperties(CmdYes, "Yes", New Size(56, 24), New Point(CInt((Width - 125.0)), Height - 65))
                CmdNo = New Button()
                ButtonProperties(CmdNo, "No", New Size(56, 24), New Point(Width - 70, Height - 65))
            Case MessageBoxButtons.YesNoCancel
                CmdYes = New Button()
                ButtonProperties(CmdYes, "Yes", New Size(56, 24), New Point(Width - 44 - 136, Height - 52 - 5 - 8))
                CmdNo = New Button()
                ButtonProperties(CmdNo, "No", New Size(56, 24), New Point(CInt((Width - 125.0)), Height - 52 - 5 - 8))
                CmdCancel = New Button()
                ButtonProperties(CmdCancel, "Cancel", New Size(56, 24), New Point(Width - 70, Height - 65))
        End Select
    End Sub

    Private ReadOnly Property StandardFont() As Font
        Get
            Return _standardFont
        End Get
    End Property

    ''' <summary>
    ''' Adds the button both to the form and to _buttons, so the calling order fixes its
    ''' default-button index.
    ''' </summary>
    Private Sub ButtonProperties(ByVal btn As Button, ByVal txt As String, ByVal sz As Size, ByVal lc As Point)
        With btn
            .BringToFront()
            .Size = sz
            .Text = txt
            .BackColor = Color.Transparent
            .FlatAppearance.BorderSize = 0
            .FlatStyle = FlatStyle.Standard
            .Location = lc
            .Anchor = (AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right)
            .TextAlign = ContentAlignment.MiddleCenter
            .Font = _standardFont
            .Visible = True
        End With
        Controls.Add(btn)
        _buttons.Add(btn)
    End Sub

    ''' <summary>
    ''' The picture box is created even for None because the form height reads its 35-pixel height.
    ''' Enum aliases share values, so Warning, Hand, Stop and Asterisk also match these cases;
    ''' unlisted icons leave no image.
    ''' </summary>
    Private Sub CreateMessageIcon(ByVal msgIcon As MessageBoxIcon)
        _picMsgIcon = New PictureBox()
        With _picMsgIcon
            .Size = New Size(35, 35)
            .Location = New Point(8, 40)
            .BackColor = Color.Transparent
            .BorderStyle = BorderStyle.None
            .SendToBack()
            .Visible = True
        End With

        Select Case msgIcon
            Case MessageBoxIcon.Exclamation
                _picMsgIcon.Image = SystemIcons.Exclamation.ToBitmap()
            Case MessageBoxIcon.Question
                _picMsgIcon.Image = SystemIcons.Question.ToBitmap()
            Case MessageBoxIcon.Information
                _picMsgIcon.Image = SystemIcons.Asterisk.ToBitmap()
            Case MessageBoxIcon.Error
                _picMsgIcon.Image = SystemIcons.Error.ToBitmap()
            Case MessageBoxIcon.None
                _picMsgIcon.Image = Nothing
        End Select
    End Sub

    ''' <summary>
    ''' Places the label at (48, 40), right of the icon, at least 35 pixels tall.
    ''' InternalShowMessage sets its text and auto-sizing afterward.
    ''' </summary>
    Private Sub CreateMessage()
        _lblMessage = New Label()

        With _lblMessage
            .Text = ""
            .Height = System.Math.Max(_msgSize.Height, 35)
            .Width = _msgSize.Width
            .Location = New Point(48, 40)
            .AutoSize = False 'change to turn auto sizing
            .Font = _standardFont
            .TextAlign = ContentAlignment.TopLeft
            .BackColor = Color.Transparent
            .SendToBack()
            .Visible = True
        End With
    End Sub

    ''' <summary>
    ''' Measures with the form's Font, wrapping at winWdth, and adds 100 to the width, so a 400x30
    ''' measurement returns 500x30. The Int16 conversion throws on values over 32767, which
    ''' InternalShowMessage turns into Cancel.
    ''' </summary>
    Private Function StringSize(ByVal msgText As String, ByVal winWdth As Integer) As Size
        Dim w As Graphics = CreateGraphics()
        Dim sz As SizeF = w.MeasureString(msgText, Font, winWdth)
        w.Dispose()
        Return New Size(Convert.ToInt16((sz.Width + 100)), Convert.ToInt16((sz.Height)))
    End Function

    Private Sub PaintControl(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
        If _isDone = False Then
            _isDone = True
            FormBorderStyle = FormBorderStyle.None

            CustomDraw.FillControlWithBorder(Panel1, _
                False, False, _
                0, Nothing _
            )

            CustomDraw.FillControlWithBorder(Me, _
                False, True, _
                5, Nothing _
            )
        End If
    End Sub

    Private Sub Panel1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Panel1.MouseDown, lblTitle.MouseDown
        ' Control.MouseButtons reports the current button state, so this string test passes only
        ' when the left button alone is down; with left and right pressed together the text is
        ' "Left, Right".
        If String.Compare(Control.MouseButtons.ToString(), "Left") = 0 Then 'allow only left mouse button
            CustomDraw.MouseDown(sender, e)
        End If
    End Sub
    Private Sub Panel1MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Panel1.MouseMove, lblTitle.MouseMove
        If String.Compare(Control.MouseButtons.ToString(), "Left") = 0 Then
            ' MouseDown forwards the original sender, while MouseMove and MouseUp pass the form
            ' itself.
            CustomDraw.MouseMove(Me, e)
        End If
    End Sub
    Private Sub Panel1MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Panel1.MouseUp, lblTitle.MouseUp
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            CustomDraw.MouseUp(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Each handler records its result before Close, because Close ends ShowDialog and
    ''' InternalShowMessage then returns _result.
    ''' </summary>
    Private Sub CmdAbortClick(ByVal sender As Object, ByVal e As EventArgs) Handles CmdAbort.Click
        _result = DialogResult.Abort
        Close()
    End Sub

    Private Sub CmdCancelClick(ByVal sender As Object, ByVal e As EventArgs) Handles CmdCancel.Click
        _result = DialogResult.Cancel
        Close()
    End Sub
    Private Sub CmdIgnoreClick(ByVal sender As Object, ByVal e As EventArgs) Handles CmdIgnore.Click
        _result = DialogResult.Ignore
        Close()
    End Sub
    Private Sub CmdNoClick(ByVal sender As Object, ByVal e As EventArgs) Handles CmdNo.Click
        _result = DialogResult.No
        Close()
    End Sub
    Private Sub CmdOkClick(ByVal sender As Object, ByVal e As EventArgs) Handles CmdOk.Click
        _result = DialogResult.OK
        Close()
    End Sub
    Private Sub CmdRetryClick(ByVal sender As Object, ByVal e As EventArgs) Handles CmdRetry.Click
        _result = DialogResult.Retry
        Close()
    End Sub
    Private Sub CmdYesClick(ByVal sender As Object, ByVal e As EventArgs) Handles CmdYes.Click
        _result = DialogResult.Yes
        Close()
    End Sub

#End Region

#Region " Overloaded Methods "
    ''' <summary>
    ''' Returns Cancel if display fails, and disposes the form and its font whatever happens.
    ''' </summary>
    Public Shared Function ShowMessage(ByVal message As String, Optional ByVal title As String = "", Optional ByVal msgIcon As MessageBoxIcon = MessageBoxIcon.None,
                                       Optional ByVal msgButtons As MessageBoxButtons = MessageBoxButtons.OK,
                                       Optional ByVal msgDefault As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
        Dim msgForm As New CustomMessage()
        Dim rtn As DialogResult = DialogResult.Cancel

        Try
            Dim result = msgForm.InternalShowMessage(message, title, msgIcon, msgButtons, msgDefault)
            msgForm.Close()

            rtn = result

        Catch
            ' clean up will be done in finally block
        Finally
            msgForm.Dispose()
            ' The form's Dispose does not release fonts assigned to its controls, so this
            ' instance's font is released here explicitly.
            msgForm._standardFont.Dispose()
            msgForm = Nothing
        End Try

        Return rtn
    End Function

#End Region
End Class
End Namespace
