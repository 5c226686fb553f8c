' Requires a non-blank customer key and fails at once with a missing-code message if there is
' none. Otherwise it defers to AccountBaseExistsValidator, with RecordExistsID supplying the
' customer-already-exists message ID.
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.IxleVo.Finance.Common.Validation.Account

Public Class CustomerCodeValidator
    Inherits AccountBaseExistsValidator(Of CustomerDTO)
#Region "Implementation"
    Protected Overrides Function InternalValidate(ByVal objectToValidate As CustomerDTO) As Boolean
        If String.IsNullOrWhiteSpace(objectToValidate.Key) Then
            AddMessage("CustomerCodeValidatorException.CustomerCodeMissing") : Return False
        End If

        Return MyBase.InternalValidate(objectToValidate)
    End Function
#Region "Properties"
    Protected Overrides ReadOnly Property RecordExistsID() As String
        Get
            Return "CustomerCodeValidatorException.CustomerAlreadyExist"
        End Get
    End Property
#End Region
#End Region
End Class
