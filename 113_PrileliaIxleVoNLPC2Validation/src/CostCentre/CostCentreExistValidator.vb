' Checks that a cost-centre record has a key, then passes it to the shared record-exists check,
' supplying that check's message key and using the record's code as the message parameter.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Common.Validation.Master

Namespace CostCentre
    Public Class CostCentreExistValidator
        Inherits MasterRecordExistsValidator(Of CostCentreDTO)

        Protected Overrides Function InternalValidate(objectToValidate As CostCentreDTO) As Boolean
            ' A blank or whitespace-only key is reported as missing and the base check is never
            ' reached.
            If String.IsNullOrWhiteSpace(objectToValidate.Key) Then
                AddMessage("CostCentreExistValidator.CostCentreMissing")
                Return False
            End If
            Return MyBase.InternalValidate(objectToValidate)
        End Function

        Public Overrides ReadOnly Property IsCritical As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides ReadOnly Property RecordExistsID As String
            Get
                Return "RecordExistValidator.CostCentreExist"
            End Get
        End Property

        ''' <summary>
        ''' Only the Code goes into the message, not the Key tested in InternalValidate.
        ''' </summary>
        Protected Overrides Sub SetMessageParameters(masterTableDTO As CostCentreDTO)
            MessageParameters = New List(Of String) From {masterTableDTO.Code}
        End Sub

    End Class
End Namespace
