' Adds a SourceID property of type Object to the Spring validation ErrorMessage; the value is
' stored as given and returned unchanged.
Imports Spring.Validation
Public Class CErrorMessage
    Inherits ErrorMessage

    Private _sourceID As Object
    Public Property SourceID() As Object
        Get
            Return Me._sourceID
        End Get
        Set(ByVal value As Object)
            Me._sourceID = value
        End Set
    End Property

End Class
