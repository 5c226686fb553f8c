Namespace Validation
    ''' <summary>
    ''' Looks up the text of a message by its id, with parameters to insert.
    ''' </summary>
    Public Interface IBasicMessageMapper
        ''' <summary>
        ''' Returns a message string
        ''' </summary>
        Function GetMessage(ByVal messageID As String, ByVal parameters() As String) As String
    End Interface
End Namespace
