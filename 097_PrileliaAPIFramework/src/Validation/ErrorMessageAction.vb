Imports System.Collections
Imports Prilelia.DTO.Base.Core
Imports Spring.Validation

Namespace Validation
    ''' <summary>
    ''' Adds a DTOErrorMessage to its providers when the validator fails. The parameters are
    ''' expressions evaluated against the validated object; the property names given become the
    ''' message's erroneous properties. Without a source id the validated object's SourceId is used.
    ''' </summary>
    Public Class ErrorMessageAction(Of T)
        Inherits Spring.Validation.Actions.ErrorMessageAction

        Private Shared ReadOnly DefaultProviders As String() = {"errorList"}

        Public Sub New(ByVal messageId As String, ByVal providers As String())
            MyBase.New(messageId, providers)
        End Sub

        Public Sub New(ByVal messageId As String, ByVal sourceId As Object, ByVal propertyParams As String())
            MyBase.New(messageId, DefaultProviders)
            Me.SourceID = sourceId
            Me.PropertyParams = propertyParams
        End Sub

        Public Property SourceID As Object
        Public Property PropertyParams As String()
        Friend Property GroupMessageID As String
        Friend Property GroupBaseParameters As String()

        Protected Overrides Function CreateErrorMessage(ByVal validationContext As Object, ByVal contextParams As IDictionary) As ErrorMessage
            Dim source = TryCast(validationContext, IBusinessObjectWithSource)
            Dim message As New DTOErrorMessage(MessageId, If(SourceID, source?.SourceId), ResolveArguments(validationContext, contextParams))
            message.DtoType = If(validationContext?.GetType().Name, GetType(T).Name)
            If PropertyParams IsNot Nothing Then
                message.ErroneousProperties = PropertyParams.ToList()
            End If
            message.GroupMessageID = GroupMessageID
            message.GroupBaseParameters = GroupBaseParameters
            Return message
        End Function
    End Class

    ''' <summary>
    ''' An ErrorMessageAction whose source id is set after it is made.
    ''' </summary>
    Public Class DTOErrorMessageSource(Of T)
        Inherits ErrorMessageAction(Of T)

        Public Sub New(ByVal messageId As String, ByVal providers As String())
            MyBase.New(messageId, providers)
        End Sub
    End Class
End Namespace
