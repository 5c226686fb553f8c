' Forwards clicks on its cmdExit button as a parameterless ButtonClicked event for listeners.
Imports System.Windows.Forms

Namespace Prilelia.Excelerator.[Shared]
Public Class CancelButton
    Public Event ButtonClicked()

    Private Sub cmdExit_Click(sender As Object, e As EventArgs) Handles cmdExit.Click
        RaiseEvent ButtonClicked()
    End Sub
End Class
End Namespace
