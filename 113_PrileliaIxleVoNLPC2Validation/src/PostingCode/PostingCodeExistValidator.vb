Imports Prilelia.IxleVo.Common.Validation.Master
Namespace PostingCode
''' <summary>
''' A blank key fails at once with its own message, before the base record check runs.
''' </summary>
Public Class PostingCodeExistValidator
    Inherits MasterRecordExistsValidator(Of Finance.Types.GL.PostingCodeDTO)

    Protected Overrides Function InternalValidate(objectToValidate As Finance.Types.GL.PostingCodeDTO) As Boolean
        If String.IsNullOrWhiteSpace(objectToValidate.Key) Then
            Me.AddMessage("RecordExistValidator.PostingCodeMissing")
            Return False
        End If
        Return MyBase.InternalValidate(objectToValidate)
    End Function

    ''' <summary>
    ''' Allows child classes to specify the message ID that will be displayed if the record exists
    ''' </summary>
    Protected Overrides ReadOnly Property RecordExistsID As String
        Get
            Return "PostingCodeAPI.PostingCodeAlreadyExist"
        End Get
    End Property

    ''' <summary>
    ''' Allows child classes to set the message parameters that will be used to show the validation failure message
    ''' </summary>
    ''' <param name="masterTableDTO">Object for which the code may exist</param>
    Protected Overrides Sub SetMessageParameters(masterTableDTO As Finance.Types.GL.PostingCodeDTO)
        ' The message shows the posting code.
        Me.MessageParameters = New List(Of String) From {masterTableDTO.Code}
    End Sub
End Class
End Namespace
