Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types

''' <summary>
''' The supplier's currency must be one of the company's currencies; a blank currency passes.
''' </summary>
Public Class CurrencyValidator
    Inherits MasterDTOWarningValidatorBase(Of SupplierDTO)

    ''' <summary>
    ''' The property names this validator reports against, handed out through PropertiesValidated.
    ''' </summary>
    Private _PropertiesValidated As New List(Of String) From {"CurrencyCode"}

    Public Property CECurrencyDAO() As ICECurrencyDAO

    Protected Overrides Function InternalValidate(objectToValidate As SupplierDTO) As Boolean
        ' Set before the check so the message can show the entered code.
        MessageParameters = New List(Of String) From {objectToValidate.CurrencyCode}

        ' A blank or whitespace code skips the look-up and passes. Otherwise, GetClosest returning
        ' Nothing means no company currency matches, which adds one InvalidCurrency message and
        ' gives False.
        If Not String.IsNullOrWhiteSpace(objectToValidate.CurrencyCode) AndAlso CECurrencyDAO.GetClosest(objectToValidate.CurrencyCode) Is Nothing Then
            AddMessage("CurrencyValidatorException.InvalidCurrency")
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
