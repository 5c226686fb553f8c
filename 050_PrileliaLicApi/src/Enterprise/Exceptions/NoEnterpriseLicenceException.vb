' Exception signalling that no enterprise licence exists; the parameterless constructor supplies a
' default message asking for the server to be registered.
Namespace Enterprise.Exceptions
    Public Class NoEnterpriseLicenceException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New()
            MyBase.New("No enterprise licence exists. Please register this server.")
        End Sub
    End Class
End Namespace
