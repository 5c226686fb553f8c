Imports System.Windows.Controls

Namespace Prilelia.Excelerator.Sage200.Finance.Controls
Public Class DeleteControl1
    ''' <summary>
    ''' Plain auto property with no change notification.
    ''' </summary>
    Public Property DeleteText As String

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub OnLoaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
    End Sub
End Class
End Namespace
