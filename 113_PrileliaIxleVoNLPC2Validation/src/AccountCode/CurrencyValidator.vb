' For a new account code only, checks that a non-blank currency code is known to the currency DAO.
Imports System.Collections.Generic
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.GL


Namespace AccountCode
Public Class CurrencyValidator
    Inherits MasterDTOWarningValidatorBase(Of AccountCodeDTO)

    Private _PropertiesValidated As New List(Of String)({"CurrencyCode"})

    ''' <summary>
    ''' Used only to learn whether the code is already stored. For a stored account the currency is
    ''' not looked up here.
    ''' </summary>
    Public Property AccountCodeDAO As IAccountCodeDAO
    Public Property CECurrencyDAO As ICECurrencyDAO

    Protected Overrides Function InternalValidate(ByVal objectToValidate As AccountCodeDTO) As Boolean

        With objectToValidate
            Dim existingAccount As AccountCodeDTO = AccountCodeDAO.GetData(.Code)

            MessageParameters = New List(Of String)(New String() {.CurrencyCode})
            ' All three conditions must hold to fail: no stored account, a non-blank currency, and
            ' GetClosest returning Nothing. A blank currency or a stored account always passes.
            ' AccountCodeValidator rejects a currency change on a stored account.
            If existingAccount Is Nothing AndAlso (Not String.IsNullOrWhiteSpace(.CurrencyCode)) AndAlso CECurrencyDAO.GetClosest(.CurrencyCode) Is Nothing Then
                AddMessage("CurrencyValidator.InvalidCurrency")
                Return False
            End If

        End With

        Return True
    End Function

    Protected Overrides ReadOnly Property PropertiesValidated As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property

End Class
End Namespace
