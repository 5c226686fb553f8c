' Lets the user pick a folder with a Windows Forms folder browser and shows the chosen path in
' txtDefaultPath. IsSave exposes the private _isSave flag read-only.
Imports System.Windows.Forms

Namespace Prilelia.Excelerator.Shared.UserControls
Public Class FileSaveConfirmation

    Private _isSave As Boolean
    Public ReadOnly Property IsSave() As Boolean
        Get
            Return _isSave
        End Get
    End Property

    Private Sub BtnPathClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnPath.Click
        Dim _selectFolder As FolderBrowserDialog = New FolderBrowserDialog
        ' Only OK updates the text; cancelling leaves the previous path.
        If (_selectFolder.ShowDialog() = DialogResult.OK) Then

            txtDefaultPath.Text = _selectFolder.SelectedPath

        End If
    End Sub

End Class
End Namespace
