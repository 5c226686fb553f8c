Imports Spring.Context
Imports Spring.Util
Imports Prilelia.DTO.Base
Imports Prilelia.API.Framework.Validation
Imports Prilelia.Logging

Public Class MessageMapper
    Implements IMessageMapper

#Region "properties"

    Public Property MessageSource As IMessageSource

    ''' <summary>
    ''' Optional. LogError does nothing while this is unset.
    ''' </summary>
    Public Property Logger As ILog

#End Region

#Region "privateMethods"

    ''' <summary>
    ''' Builds the messages held in an ErrorDTO's BaseLevelText collection.
    ''' These strings represent the RTI IDs and their parameters that are
    ''' assembled to make up a string for presentation. MessageDefinitions
    ''' held in the RtiResources file (this is a culture specific file,
    ''' there may be more than 1) are used to format these strings.
    ''' </summary>
    ''' <param name="id">The string extracted from the BaseLevelText collection
    ''' that represents the RTI ID and its parameters.
    ''' </param>
    ''' <param name="parameters">An array of parameters from the Parameters
    ''' collection. When the BaseLevelText object was created (at the time the
    ''' error was generated) the number of empty parameters (represented by [])
    ''' was counted and the original number of parameters supplied was stored
    ''' in the GroupBaseParameters field. This field is used to split the
    ''' Parameters collection into two.The first part becomes the paramters embedded
    ''' in the BaseLevelText (this method) and the second are the parameters
    ''' stored in the ErrorDTOs Context field, not that any of the ^ character
    ''' is replaced by []. It is actually ^^ that will be replaced when the
    ''' RTI message is built.
    ''' </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function BuildGroupMessage(id As String,
                                       parameters As String()) As String

        ' A missing ID or a format error gives placeholder text instead of throwing. Any other
        ' exception propagates to the caller.
        Try
            Return MessageSource.GetMessage(id, parameters)
        Catch ex As NoSuchMessageException
            LogError("GroupMessageNotFound for id:" & id)
            Return "(GroupMessageNotFound)"
        Catch ex As System.FormatException
            LogError("GroupMessageNotFound format error for id:" & id, ex)
            Return "(GroupMessageNotFound)"
        Catch ex As Exception
            Throw
        End Try

    End Function

    Protected Sub LogError(message As String)
        LogError(message, Nothing)
    End Sub

    Protected Sub LogError(message As String, ByVal ex As Exception)
        If Logger IsNot Nothing Then
            Logger.Error(message, ex)
        End If

    End Sub

#End Region

    ''' <summary>
    ''' default constructor
    ''' </summary>
    Public Sub New()
    End Sub


    ''' <summary>
    ''' Builds the context first, then the description. A failed context lookup is already turned
    ''' into placeholder text by BuildGroupMessage, so only a description failure reaches the
    ''' catches. That failure makes the description fall back to the ID.
    ''' </summary>
    Public Function CreateErrorDTO(dtoError As DTOErrorMessage) As ErrorMessageDTO Implements IMessageMapper.CreateErrorDTO

        AssertUtils.ArgumentNotNull(MessageSource, "messageSource")



        Dim historicErrorMessage As String

        Dim contextDetails As String
        Dim idMappedOK As Boolean = False
        contextDetails = String.Empty

        Try
            Dim dto As DTOErrorMessage
            dto = dtoError
            If Not String.IsNullOrEmpty(dto.GroupMessageID) Then
                contextDetails = BuildGroupMessage(dto.GroupMessageID, dto.GroupBaseParameters)
            Else
                contextDetails = String.Empty
            End If

            historicErrorMessage = dto.GetMessage(MessageSource)
            ' Set only after GetMessage succeeds, so any caught failure leaves IdMappedOK False.
            idMappedOK = True

            dto = Nothing


        Catch ex As NoSuchMessageException
            historicErrorMessage = dtoError.Id & " (message ID not mapped)"
            LogError(historicErrorMessage)
        Catch ex As System.FormatException
            'NoSuchMessageException handles an invalid ID. This handles
            'a format error mathcing the ID to the reosurces file.
            historicErrorMessage = dtoError.Id
            LogError("MessageID format error for id:" & dtoError.Id, ex)

        Catch ex As Exception
            ' Any other exception escapes before a DTO is built.
            Throw
        End Try

        'Now build the ErrorMessageDTO that contains all this historic data in its
        'Properties list. This is for Legacy ErrorMessageDTO exposure.


        Dim newDto As ErrorMessageDTO = CreateErrorDTOWithoutMessageMap(dtoError)

        newDto.Description = historicErrorMessage
        newDto.IdMappedOK = idMappedOK
        newDto.Context = contextDetails
        newDto.Company = dtoError.Company
        Return newDto

    End Function

    Public Sub MapErrorMessage(messageDTO As ErrorMessageDTO) Implements IMessageMapper.MapErrorMessage

        AssertUtils.ArgumentNotNull(MessageSource, "messageSource")

        Dim historicErrorMessage As String = String.Empty

        With messageDTO

            ' Null Parameters are passed on as Nothing, not as an empty array.
            Dim parameters() As String = If(.Parameters Is Nothing, Nothing, .Parameters.ToArray())
            ' On failure Description keeps its previous value. historicErrorMessage only feeds the
            ' log.
            Try
                .Description = MessageSource.GetMessage(.MessageId, parameters)
                .IdMappedOK = True
            Catch ex As NoSuchMessageException
                historicErrorMessage = messageDTO.MessageId & " (message ID not mapped)"
                LogError(historicErrorMessage)
            Catch ex As System.FormatException
                'NoSuchMessageException handles an invalid ID. This handles
                'a format error mathcing the ID to the reosurces file.
                historicErrorMessage = messageDTO.MessageId
                LogError("MessageID format error for id:" & messageDTO.MessageId, ex)
            End Try

            ' Runs even when the description failed. Every exception here is swallowed into text
            ' naming the group ID, and blank or whitespace-only IDs leave Context untouched.
            Try
                If Not String.IsNullOrWhiteSpace(.GroupMessageID) Then
                    .Context = MessageSource.GetMessage(.GroupMessageID, .GroupBaseParameters)
                End If
            Catch ex As Exception
                .Context = "Context id " & .GroupMessageID & " not mapped"
            End Try

        End With

    End Sub


    Public Function CreateErrorDTOWithoutMessageMap(dtoError As DTOErrorMessage) As ErrorMessageDTO Implements IMessageMapper.CreateErrorDTOWithoutMessageMap

        ' Warnings become WarningMessageDTO with their option list and global-ignore flag copied.
        ' Everything else becomes a plain ErrorMessageDTO.
        Dim isWarning As Boolean = TypeOf dtoError Is DTOWarningMessage

        Dim newDto As ErrorMessageDTO = If(TypeOf dtoError Is DTOWarningMessage, New WarningMessageDTO, New ErrorMessageDTO)

        'set these items.
        newDto.MessageId = dtoError.Id
        newDto.SourceId = dtoError.SourceID
        newDto.SourceId2 = dtoError.SourceID2
        newDto.DtoType = dtoError.DtoType
        newDto.HasBeenHandled = dtoError.HasBeenHandled

        If isWarning Then
            Dim objWarning As DTOWarningMessage = CType(dtoError, DTOWarningMessage)
            Dim dto As WarningMessageDTO = CType(newDto, WarningMessageDTO)
            dto.OptionList = objWarning.OptionList
            dto.AcceptsGlobalIgnore = objWarning.AcceptsGlobalIgnore
        End If


        ' Parameters come first, then erroneous property names. For example, parameters {5, "A"}
        ' with property "Name" give {"5", "A", "Name"}.
        Dim paramList As New List(Of String)
        If dtoError.Parameters IsNot Nothing Then
            For Each param As Object In dtoError.Parameters
                'Convert the params into a list of strings.
                paramList.Add(CStr(param))
            Next
        End If
        'Include the ErroneousItem name in the ParamList
        If dtoError.ErroneousProperties IsNot Nothing Then
            paramList.AddRange(dtoError.ErroneousProperties)
        End If
        newDto.Parameters = paramList.ToArray()

        Return newDto

    End Function


End Class
