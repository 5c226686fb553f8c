' Plain holder for five strings keyed by an integration code; each starts as Nothing and has no
' serialization attributes.
Namespace PR
    Public Class PRIntDDTo

        Public Property Component() As String
        Public Property IntegrationCode() As String
        Public Property ItemCode1() As String
        Public Property ItemCode2() As String
        Public Property PartGlCode() As String

    End Class

End Namespace
