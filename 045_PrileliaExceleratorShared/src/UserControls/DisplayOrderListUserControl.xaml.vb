' Handles hyperlink navigation requests by passing the link's absolute URI to Process.Start.
Imports System.Windows.Navigation

Namespace Prilelia.Excelerator.Shared.UserControls
Public Class DisplayOrderListUserControl

    Private Sub OnNavigate(sender As Object, e As RequestNavigateEventArgs)

        Process.Start(New ProcessStartInfo(e.Uri.AbsoluteUri))

    End Sub
End Class
End Namespace
