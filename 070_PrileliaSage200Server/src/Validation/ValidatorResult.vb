' Holds one validation finding: a message ID with parameter values, the source object, ignore
' flags and group-level message data, with HasBeenHandled and IsIgnorable starting False.
Imports Prilelia.Sage200.Server.Types

Namespace Prilelia.Sage200.Server.Validation
    Public Class ValidatorResult
        Public Property MessageID As String
        Public Property ParameterValues As List(Of Object)
        Public Property SourceID As Object
        Public Property HasBeenHandled As Boolean = False
        Public Property AcceptsGlobalIgnore As Boolean
        Public Property IsIgnorable As Boolean = False
        Public Property GroupBaseParameters As String()
        Public Property GroupMessageID As String
    End Class
End Namespace
