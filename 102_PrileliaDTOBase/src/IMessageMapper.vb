''' <summary>
''' Receives one error message object to map, returning nothing.
''' </summary>
Public Interface IMessageMapper
    Sub MapErrorMessage(messageDTO As ErrorMessageDTO)
End Interface
