' Checks a customer's ECVatReg value against a lookup through EcvregmDAO and adds a warning
' message when a non-blank value is not found. InternalValidate stores the value in
' MessageParameters first, so any message can show it, and only then queries the DAO.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class ECVATRegistrationValidator
    Inherits MasterDTOWarningValidatorBase(Of CustomerDTO)

    Private _EcvregmDAO As IEcvregmDAO
    Private _PropertiesValidated As List(Of String) = New String() {"ECVatReg"}.ToList()

    Public Property EcvregmDAO As IEcvregmDAO
        Get
            Return _EcvregmDAO
        End Get
        Set(value As IEcvregmDAO)
            _EcvregmDAO = value
        End Set
    End Property

    Protected Overrides Function InternalValidate(ByVal objectToValidate As CustomerDTO) As Boolean
        MessageParameters = New String() {objectToValidate.ECVatReg}.ToList()
        ' Blank, Nothing or whitespace values pass without a DAO call. A value counts as found
        ' when GetData returns anything other than Nothing.
        If Not String.IsNullOrWhiteSpace(objectToValidate.ECVatReg) AndAlso EcvregmDAO.GetData(objectToValidate.ECVatReg) Is Nothing Then
            AddMessage("ECVATRegistrationValidatorException.InvalidECVATRegistration")
            Return False
        End If

        Return True
    End Function

    Protected Overrides ReadOnly Property PropertiesValidated As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property

End Class
