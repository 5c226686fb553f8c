' Warns when OPPriceListDAO.Exists reports that a customer's SpecialPrice value is not an existing
' price list. It records the value in MessageParameters, accepts blank input and otherwise checks
' existence.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class SpecialPriceListValidator
    Inherits MasterDTOWarningValidatorBase(Of CustomerDTO)

    Private _OPPriceListDAO As IPriceListDAO
    Private _PropertiesValidated As List(Of String) = New String() {"SpecialPrice"}.ToList()

    Public Property OPPriceListDAO As IPriceListDAO
        Get
            Return _OPPriceListDAO
        End Get
        Set(value As IPriceListDAO)
            _OPPriceListDAO = value
        End Set
    End Property

    Protected Overrides Function InternalValidate(ByVal objectToValidate As CustomerDTO) As Boolean
        MessageParameters = New String() {objectToValidate.SpecialPrice}.ToList()
        If Not String.IsNullOrWhiteSpace(objectToValidate.SpecialPrice) AndAlso Not OPPriceListDAO.Exists(objectToValidate.SpecialPrice) Then
            ' The message key uses the PriceListValidatorException prefix rather than one named
            ' after this class, so a search for this class's own prefix will not find it.
            AddMessage("PriceListValidatorException.InvalidSpecialPrice")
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
