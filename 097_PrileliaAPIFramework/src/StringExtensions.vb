' Extension methods that replace a Nothing string with a given default or with an empty string. An
' empty string that is not Nothing is returned unchanged.
Imports System.Runtime.CompilerServices
<HideModuleName()>
Public Module StringExtensions

    <Extension()>
    Public Function GetValueOrDefault(ByVal Str As String, ByVal defaultValue As String) As String
        If Str IsNot Nothing Then
            Return Str
        End If
        Return defaultValue
    End Function

    <Extension()>
    Public Function GetValueOrDefault(ByVal Str As String) As String
        ' Only Nothing is replaced. Whitespace or empty input is returned as is.
        If Str IsNot Nothing Then
            Return Str
        End If
        Return String.Empty
    End Function

End Module
