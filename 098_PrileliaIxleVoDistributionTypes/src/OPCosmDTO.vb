''' <summary>
''' Holds one sales category string behind a plain get/set property with no checks.
''' </summary>
Public Class OPCosmDTO
    Private _SalesCategory As String

    Public Property SalesCategory() As String
        Get
            Return _SalesCategory
        End Get
        Set(ByVal value As String)
            _SalesCategory = value

        End Set
    End Property

End Class
