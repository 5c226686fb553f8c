' Warns when CECenacodeDAO.GetData returns no entry for a customer's Language code, looked up with
' the fixed first key "001" and the language as the second key. Blank values are accepted without
' a lookup, and the value is stored in MessageParameters before the check.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class LanguageValidator
    Inherits MasterDTOWarningValidatorBase(Of CustomerDTO)

    Private _CECenacodeDAO As ICECenacodeDAO
    Private _PropertiesValidated As List(Of String) = New String() {"Language"}.ToList()

    Public Property CECenacodeDAO As ICECenacodeDAO
        Get
            Return _CECenacodeDAO
        End Get
        Set(value As ICECenacodeDAO)
            _CECenacodeDAO = value
        End Set
    End Property

    Protected Overrides Function InternalValidate(ByVal objectToValidate As CustomerDTO) As Boolean
        MessageParameters = New String() {objectToValidate.Language}.ToList()
        ' Nothing from GetData means no match. Any returned object, whatever its content, counts
        ' as valid.
        If Not String.IsNullOrWhiteSpace(objectToValidate.Language) AndAlso CECenacodeDAO.GetData("001", objectToValidate.Language) Is Nothing Then
            AddMessage("LanguageValidatorException.InvalidLanguage")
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
