Namespace Forms

    ''' <summary>
    ''' A question with up to three answers (ButtonMode 3: Yes, Yes to all and Cancel). The answer
    ''' is in YesButtonResult: 1 for Yes, 2 for Yes to all, 0 for Cancel or a closed window.
    ''' </summary>
    Public Class UserPrompt
        Inherits System.Windows.Forms.Form

        Public Property ButtonMode As Integer = 3
        Public Property YesCaption As String = "Yes"
        Public Property YesAllCaption As String = "Yes to all"
        Public Property CancelButtonCaption As String = "Cancel"
        Public Property YesButtonResult As Integer

        Public Sub ShowProgress(message As String, modal As Boolean)
            Dim buttons As New System.Windows.Forms.FlowLayoutPanel With {.Dock = System.Windows.Forms.DockStyle.Bottom, .FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft, .Height = 36}
            Controls.Add(New System.Windows.Forms.Label With {.Text = message, .Dock = System.Windows.Forms.DockStyle.Fill, .Padding = New System.Windows.Forms.Padding(8)})
            Controls.Add(buttons)
            ' Laid out right to left: Cancel, then Yes to all, then Yes.
            Dim answers = {(0, CancelButtonCaption), (2, YesAllCaption), (1, YesCaption)}
            For Each answer In answers.Skip(3 - ButtonMode)
                Dim result = answer.Item1
                Dim button As New System.Windows.Forms.Button With {.Text = answer.Item2, .AutoSize = True}
                AddHandler button.Click, Sub()
                                             YesButtonResult = result
                                             Close()
                                         End Sub
                buttons.Controls.Add(button)
            Next
            Text = System.Windows.Forms.Application.ProductName
            Width = 480
            Height = 160
            YesButtonResult = 0
            If modal Then ShowDialog() Else Show()
        End Sub
    End Class
End Namespace
