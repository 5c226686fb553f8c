Imports Prilelia.DTO.Base.Core

Namespace Validation
    ''' <summary>
    ''' Base of validators of one DTO type. Messages added while validating carry the DTO's
    ''' SourceId, and the property names given become their parameters.
    ''' </summary>
    Partial Public MustInherit Class DTOValidator(Of T As IBusinessObjectWithSource)
        Inherits BaseValidator(Of T)

        Private _objectBeingValidated As T

        Protected Overrides Function Validate(ByVal objectToValidate As Object) As Boolean
            _objectBeingValidated = CType(objectToValidate, T)
            Return MyBase.Validate(objectToValidate)
        End Function

        ''' <summary>
        ''' No leading parameters unless a validator names them.
        ''' </summary>
        Protected Overrides ReadOnly Property BaseProperties As String()
            Get
                Return New String() {}
            End Get
        End Property

        Protected Overrides Sub AddMessage(ByVal id As String)
            AddMessage(id, New String() {})
        End Sub

        Protected Overloads Sub AddMessage(ByVal messageId As String, ByVal ParamArray propertyParams As String())
            AddMessage(messageId, If(_objectBeingValidated Is Nothing, Nothing, _objectBeingValidated.SourceId), propertyParams)
            Dim action = TryCast(Actions.Last(), ErrorMessageAction(Of T))
            If action IsNot Nothing Then
                action.GroupMessageID = GroupMessageID
                action.GroupBaseParameters = GroupBaseParameters
            End If
        End Sub
    End Class
End Namespace
