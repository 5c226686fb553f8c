Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core

Namespace Validation
    ''' <summary>
    ''' Warnings of the older validators: a warning the user has already answered (an entry of the
    ''' IgnoreWarnings of the DTO or its owners) passes with the option chosen; any other is added
    ''' to the errors as a DTOWarningMessage with its options, and the validator fails.
    ''' </summary>
    Partial Public MustInherit Class DTOValidator(Of T As IBusinessObjectWithSource)

        ''' <summary>
        ''' Parameters of the warnings this validator raises when it names no properties.
        ''' </summary>
        Protected Property MessageParameters As List(Of String)

        ''' <summary>
        ''' Turns message ids into text where a validator words a message of its own.
        ''' </summary>
        Public Property MessageMapper As IMessageMapper

        Protected Overridable ReadOnly Property HasWarnings As Boolean = False

        ''' <summary>
        ''' Called with the option chosen when a warning of this validator is ignored.
        ''' </summary>
        Protected Overridable Sub OnWarningIgnored(optionChosen As WarningOption)
        End Sub

        Protected Function IgnoreWarning(objectToValidate As T, id As String, warningOptions As List(Of WarningOption)) As Boolean
            Return IgnoreWarning(objectToValidate, id, warningOptions, New String() {})
        End Function

        Protected Function IgnoreWarning(objectToValidate As T, id As String, ParamArray propertyParams As String()) As Boolean
            Return IgnoreWarning(objectToValidate, id, Nothing, propertyParams)
        End Function

        Private Function IgnoreWarning(objectToValidate As T, id As String, warningOptions As List(Of WarningOption), propertyParams As String()) As Boolean
            ' Without options of its own a warning may be ignored with all the others.
            Dim warning As New WarningMessageDTO With {.MessageId = id, .OptionList = warningOptions, .AcceptsGlobalIgnore = warningOptions Is Nothing}
            Dim dto = TryCast(objectToValidate, BusinessDTO)
            Dim ignoreAll As Boolean = False
            Dim answered = If(dto Is Nothing, Nothing, dto.IsWarningOnThisOrParentsList(warning, ignoreAll))
            If answered IsNot Nothing Then
                answered.WasIgnored = True
                OnWarningIgnored(answered.SelectedOption)
                Return True
            End If
            If ignoreAll Then Return True

            If propertyParams.Length = 0 AndAlso MessageParameters IsNot Nothing Then
                propertyParams = MessageParameters.Select(Function(p) APIUtils.Literal(p)).ToArray()
            End If
            AddMessage(id, propertyParams)
            Dim errorAction = DirectCast(Actions.Last(), ErrorMessageAction(Of T))
            Actions(Actions.Count - 1) = New WarningMessageAction(Of T)(errorAction, warningOptions)
            Return False
        End Function
    End Class

    ''' <summary>
    ''' The message of a warning: a DTOWarningMessage with the options the user may choose.
    ''' </summary>
    Public Class WarningMessageAction(Of T)
        Inherits ErrorMessageAction(Of T)

        Private ReadOnly _options As List(Of WarningOption)

        Public Sub New(errorAction As ErrorMessageAction(Of T), options As List(Of WarningOption))
            MyBase.New(errorAction.MessageId, errorAction.SourceID, errorAction.PropertyParams)
            Parameters = errorAction.Parameters
            GroupMessageID = errorAction.GroupMessageID
            GroupBaseParameters = errorAction.GroupBaseParameters
            _options = options
        End Sub

        Protected Overrides Function CreateErrorMessage(validationContext As Object, contextParams As IDictionary) As Spring.Validation.ErrorMessage
            Dim message = DirectCast(MyBase.CreateErrorMessage(validationContext, contextParams), DTOErrorMessage)
            Return New DTOWarningMessage(message.Id, message.SourceID, message.Parameters) With {
                .DtoType = message.DtoType, .ErroneousProperties = message.ErroneousProperties,
                .GroupMessageID = message.GroupMessageID, .GroupBaseParameters = message.GroupBaseParameters,
                .OptionList = _options, .AcceptsGlobalIgnore = _options Is Nothing}
        End Function
    End Class
End Namespace
