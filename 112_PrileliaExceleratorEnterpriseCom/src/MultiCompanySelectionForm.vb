''' <summary>
''' Shows a modal company selection dialog, with the given view model bound to its embedded
''' selection control.
''' </summary>
Public Class MultiCompanySelectionForm

    Public Sub ShowForm(ByVal context As MultiCompanySelectionViewModel)
        MultiCompanySelectionControl1.DataContext = context
        lblTitle.Text = "Select company(s) from the list"
        ShowDialog()
    End Sub
End Class
