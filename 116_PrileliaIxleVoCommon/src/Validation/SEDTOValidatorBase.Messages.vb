Imports Prilelia.DTO.Base

Namespace Validation
    Partial Public MustInherit Class SEDTOValidatorBase(Of T As BusinessDTO)

        ''' <summary>
        ''' Adds the message with its parameters given one by one (as SEDTOValidatorNew has it).
        ''' </summary>
        Protected Overloads Sub AddMessage(ByVal messageId As String, ByVal ParamArray additionalParameters As String())
            MyBase.AddMessage(messageId, additionalParameters)
        End Sub
    End Class
End Namespace
