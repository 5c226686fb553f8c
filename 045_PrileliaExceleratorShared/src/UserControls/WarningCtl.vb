' Warning display built on ErrorDisplay that hides the inherited close button and adds one
' WinForms button per warning option. Each button is named after its option's Id. A click passes
' that Id to ButtonClickedHandler, so the caller learns which option was chosen from the name
' alone.
Imports System.Windows.Forms
Imports Prilelia.DTO.Base

Namespace Prilelia.Excelerator.[Shared].UserControls
Public Class WarningCtl
    Inherits Prilelia.Excelerator.UserControls.ErrorDisplay


    Private Sub IgnorableWarningDisplay_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        btnClose.Visible = False
    End Sub

    ''' <summary>
    ''' Buttons are 80 by 25 at x = offset, y = 2 inside pnlButtons, so the caller spaces them
    ''' through offset. OK and Cancel get an icon on the left with the text on the right; other Ids
    ''' get text only.
    ''' </summary>
    Public Overrides Sub AddButton(warningOption As WarningOption, offset As Integer)
        Dim btn = New Button()

        pnlButtons.Controls.Add(btn)

        btn.BackColor = System.Drawing.SystemColors.Control
        btn.Cursor = System.Windows.Forms.Cursors.Default
        btn.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        btn.ForeColor = System.Drawing.SystemColors.ControlText

        btn.Size = New System.Drawing.Size(80, 25)


        If warningOption.Id = "OK" Then
            btn.Image = My.Resources.answer_good16
            btn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            btn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        ElseIf warningOption.Id = "Cancel" Then
            btn.Image = My.Resources.close
            btn.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            btn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Else
            btn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        End If


        btn.Location = New System.Drawing.Point(offset, 2)
        btn.Name = warningOption.Id
        btn.RightToLeft = System.Windows.Forms.RightToLeft.No
        btn.TabIndex = 4
        ' The shown text falls back to the Id when OverrideText is null, empty or whitespace.
        btn.Text = If(String.IsNullOrWhiteSpace(warningOption.OverrideText), warningOption.Id, warningOption.OverrideText)
        btn.UseVisualStyleBackColor = False
        btn.Visible = True


        AddHandler btn.Click, AddressOf ButtonClicked
    End Sub

    Private Sub ButtonClicked(sender As Object, e As EventArgs)
        Dim btn As System.Windows.Forms.Button = sender

        If ButtonClickedHandler IsNot Nothing Then
            ButtonClickedHandler.Invoke(btn.Name)
        End If

    End Sub
End Class
End Namespace
