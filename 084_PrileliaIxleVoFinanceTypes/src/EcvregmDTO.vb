''' <summary>
''' Holds an EC state, EC country, Intrastat country and description as properties.
''' </summary>
Public Class EcvregmDTO

    Public Property ECState() As String
    Public Property ECCountry() As String
    Public Property IntrastatCountry() As String
    Public Property Description() As String

End Class
