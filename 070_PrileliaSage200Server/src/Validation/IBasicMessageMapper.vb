' Contract for turning a message ID and string parameters into message text.
Namespace Prilelia.Sage200.Server.Validation
    Public Interface IBasicMessageMapper
        Function GetMessage(messageID As String, parameters() As String) As String
    End Interface
End Namespace
