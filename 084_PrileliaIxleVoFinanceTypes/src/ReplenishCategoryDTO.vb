''' <summary>
''' Holds a category code and its description as two unvalidated strings that start as Nothing. The
''' property is spelled Descriptiom, and callers or binders must match that exact name, so renaming
''' it breaks them.
''' </summary>
Public Class ReplenishCategoryDTO

#Region " Private declarations "
    Private _Category As String
    Private _Descriptiom As String
#End Region

#Region " Information declarations "

    Public Property Category() As String
        Get
            Return _Category
        End Get
        Set(ByVal Value As String)
            _Category = Value
        End Set
    End Property

    Public Property Descriptiom() As String
        Get
            Return _Descriptiom
        End Get
        Set(ByVal Value As String)
            _Descriptiom = Value
        End Set
    End Property

#End Region

End Class
