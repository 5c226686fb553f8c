' Forwards each cmdOK click to listeners as a parameterless ButtonClicked event.
Namespace Prilelia.Excelerator.Shared.UserControls
Public Class OKButton
    Public Shadows Event ButtonClicked()
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        RaiseEvent ButtonClicked()
    End Sub
End Class
End Namespace
