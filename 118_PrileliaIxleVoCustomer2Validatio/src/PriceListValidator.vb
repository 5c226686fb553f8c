' Warns when OPPriceListDAO.Exists reports that a customer's PriceList does not exist. The value
' goes into MessageParameters first so a message can name it, and only non-blank values are looked
' up.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class PriceListValidator
    Inherits MasterDTOWarningValidatorBase(Of CustomerDTO)

    ''' <summary>
    ''' This must be set before any non-blank PriceList is validated, because InternalValidate calls
    ''' it directly.
    ''' </summary>
    Private _OPPriceListDAO As IPriceListDAO
    Private _PropertiesValidated As List(Of String) = New String() {"PriceList"}.ToList()

    Public Property OPPriceListDAO As IPriceListDAO
        Get
            Return _OPPriceListDAO
        End Get
        Set(value As IPriceListDAO)
            _OPPriceListDAO = value
        End Set
    End Property

    Protected Overrides Function InternalValidate(ByVal objectToValidate As CustomerDTO) As Boolean
        Me.MessageParameters = New String() {objectToValidate.PriceList}.ToList()
        ' Exists receives the raw value without trimming. For example, " P1" is passed with its
        ' leading space.
        If Not String.IsNullOrWhiteSpace(objectToValidate.PriceList) AndAlso Not OPPriceListDAO.Exists(objectToValidate.PriceList) Then
            AddMessage("PriceListValidatorException.InvalidPriceList")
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
