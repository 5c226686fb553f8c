' Shows the description of the selected exception-tree item in ExceptionDescriptionText, and
' clears the text when the selection becomes empty.
Imports System.Windows
Imports System.Windows.Controls

Namespace Controls
    Public Class ExceptionControl
        Private _viewModel As Models.ExceptionControlViewModel

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

    Private Sub ExceptionTree_SelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
        If e.NewValue Is Nothing Then
            ExceptionDescriptionText.Text = String.Empty
            Exit Sub
        End If
        ' An item whose type is exactly TreeViewItem gets the fixed text "Exception". Any other
        ' item must expose a Description member, which is read here by late binding.
        If e.NewValue.GetType = GetType(TreeViewItem) Then
            ExceptionDescriptionText.Text = "Exception"
            Exit Sub
        End If
        ExceptionDescriptionText.Text = e.NewValue.Description
    End Sub
End Class
End Namespace
