''' <summary>
''' Shared helpers; ConvertToYN maps Nothing to an empty string, True to "Y" and False to "N".
''' </summary>
Public Module DTOBaseUtils
    Public Const LoggerName As String = "Logger"

    Public Sub DebugPrint(ByVal message As String)

    End Sub


    Public Function ConvertToYN(ByVal value As Boolean?) As String
        If Not value.HasValue Then
            Return String.Empty
        ElseIf value Then
            Return "Y"
        Else
            Return "N"
        End If

    End Function

End Module
