''' <summary>
''' Argument checks that throw when a value is missing or a condition does not hold.
''' </summary>
Public NotInheritable Class Ensure
    Private Sub New()
    End Sub

    Public Shared Sub IsNotNull(Of T)(name As String, value As T, Optional message As String = Nothing)
        If value Is Nothing Then Throw New ArgumentNullException(name, message)
    End Sub

    Public Shared Sub IsValid(name As String, isValid As Boolean, message As String)
        If Not isValid Then Throw New ArgumentException(message, name)
    End Sub
End Class
