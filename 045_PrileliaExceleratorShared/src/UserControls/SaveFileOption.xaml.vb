Imports System.Windows.Forms
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Controls

Namespace Prilelia.Excelerator.Shared.UserControls
''' <summary>
''' Code-behind for the control, where clicking btnPath opens a folder picker and stores the chosen
''' folder as FilePath on the bound view model.
''' </summary>
Public Class SaveFileOption

    Private Sub BtnPathClick(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnPath.Click
        ' The folder picker comes from Windows Forms, although the control itself is WPF.
        Dim selectFolder As FolderBrowserDialog = New FolderBrowserDialog

        ' ShowDialog blocks until the dialog closes, and only an OK result copies SelectedPath.
        If (selectFolder.ShowDialog() = DialogResult.OK) Then
            ' DirectCast throws unless DataContext is a FileSaveOptionsVM. Cancelling changes
            ' nothing.
            DirectCast(Me.DataContext, FileSaveOptionsVM).FilePath = selectFolder.SelectedPath
        End If

    End Sub

End Class
End Namespace
