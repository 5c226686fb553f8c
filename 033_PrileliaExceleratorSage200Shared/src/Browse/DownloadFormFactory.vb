' Hands out a new DownloadForm on every request, so browse code that goes through the factory
' interface gets the download window.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Interfaces

Namespace Prilelia.Excelerator.Sage200.Shared.Browse

    Public Class DownloadFormFactory
        Implements IBrowseFormFactory

        Public Function CreateBrowseForm() As IBrowseForm Implements IBrowseFormFactory.CreateBrowseForm
            Return New DownloadForm
        End Function
    End Class
End Namespace
