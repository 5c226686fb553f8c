Imports Prilelia.DTO.Base

Namespace Validation
    ''' <summary>
    ''' A validation error of one DTO: the message id and parameters, the DTO it belongs to (SourceID)
    ''' and the names of the properties in error. MessageMapper turns it into an ErrorMessageDTO.
    ''' </summary>
    Public Class DTOErrorMessage
        Inherits CErrorMessage

        Public Sub New(ByVal id As String)
            Me.New(id, Nothing)
        End Sub

        Public Sub New(ByVal id As String, ByVal sourceId As Object, ByVal ParamArray parameters() As Object)
            Me.Id = id
            Me.SourceID = sourceId
            Me.Parameters = parameters
        End Sub

        Public Property SourceID2 As Guid
        Public Property DtoType As String
        Public Property HasBeenHandled As Boolean
        Public Property Company As String
        Public Property ErroneousProperties As List(Of String)
        Public Property GroupMessageID As String
        Public Property GroupBaseParameters As String()
    End Class

    ''' <summary>
    ''' A warning: an error the user may ignore by picking one of its options.
    ''' </summary>
    Public Class DTOWarningMessage
        Inherits DTOErrorMessage

        Public Sub New(ByVal id As String, ByVal sourceId As Object, ByVal ParamArray parameters() As Object)
            MyBase.New(id, sourceId, parameters)
        End Sub

        Public Property OptionList As List(Of WarningOption)
        Public Property AcceptsGlobalIgnore As Boolean
    End Class
End Namespace
