Imports System.Runtime.CompilerServices

''' <summary>
''' A value as a quoted literal message parameter (APIUtils.Literal), written after the value.
''' </summary>
<HideModuleName()>
Public Module LiteralExtensions

    <Extension()>
    Public Function Literal(ByVal source As String) As String
        Return APIUtils.Literal(source)
    End Function

    <Extension()>
    Public Function Literal(ByVal source As Integer) As String
        Return APIUtils.Literal(CStr(source))
    End Function

End Module
