''' <summary>
''' Creates a BrowseServicesClientServer typed on StockExLicence and keeps it only in a local
''' variable.
''' </summary>
Public Class BrowseServicesLoader

    Public Sub CreateBrowseServices()
        Dim s = New Prilelia.Sage200.Finance.BrowseServicesClientServer(Of StockExLicence)()
    End Sub

End Class
