Namespace UserControls
''' <summary>
''' The Test, OK and Exit buttons of a connection entry, one above the other; each raises its event.
''' </summary>
Public Class ButtonPanel
    Inherits UserControl

    Public Event TestClicked()
    Public Event OKClicked()
    Public Event ExitClicked()

    Public Sub New()
        Dim layout As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
        layout.Controls.Add(CreateButton("Test", Sub() RaiseEvent TestClicked()))
        layout.Controls.Add(CreateButton("OK", Sub() RaiseEvent OKClicked()))
        layout.Controls.Add(CreateButton("Exit", Sub() RaiseEvent ExitClicked()))
        Controls.Add(layout)
    End Sub

    Private Shared Function CreateButton(text As String, click As Action) As Button
        Dim button As New Button With {.Text = text, .Width = 80, .Height = 30, .Font = New Font("Tahoma", 9, FontStyle.Regular)}
        AddHandler button.Click, Sub(sender, e) click()
        Return button
    End Function
End Class
End Namespace
