' An IBrowseFormFactory whose CreateBrowseForm returns a new DownloadForm on each call.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Interfaces

Namespace Prilelia.Excelerator.Shared.Forms
Public Class DownloadFormFactory
    Implements IBrowseFormFactory

    Public Function CreateBrowseForm() As IBrowseForm Implements IBrowseFormFactory.CreateBrowseForm

        Return New DownloadForm

    End Function
End Class
End Namespace
