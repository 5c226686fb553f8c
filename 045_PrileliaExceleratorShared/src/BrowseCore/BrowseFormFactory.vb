' Creates a new BrowseForm on each call, so callers get an IBrowseForm through the factory
' interface and need not know the concrete form.
Imports Prilelia.Excelerator.Shared.Interfaces

Namespace Prilelia.Excelerator.Shared.BrowseCore

Public Class BrowseFormFactory : Implements IBrowseFormFactory
#Region " Implements IBrowsingFactory "

    Public Function CreateBrowseForm() As IBrowseForm Implements IBrowseFormFactory.CreateBrowseForm
        Return New BrowseForm
    End Function

#End Region

End Class
End Namespace
