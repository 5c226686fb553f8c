Imports System.Windows

Namespace Common
''' <summary>
''' The offline activation fields; its data context is an OfflineActivationViewModel.
''' </summary>
Partial Public Class OfflineActivation
    Private Sub Activate_OnClick(sender As Object, e As RoutedEventArgs)
        DirectCast(DataContext, OfflineActivationViewModel).Activate()
    End Sub
End Class
End Namespace
