' Checks a supplier's PayIndicator against a list of allowed codes, after turning a missing or
' empty value into a single space. InternalValidate fills the inherited FieldValues list and may
' extend it. It then sets FieldValueToValidate and leaves the membership check itself to
' InListValidatorBase.
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Common.Validation.Account
Imports Prilelia.IxleVo.Finance.Types

Public Class PaymentIndicatorValidator
    Inherits InListValidatorBase(Of SupplierDTO)
    Implements IMasterDTOValidator

    Private _PropertiesValidated As New List(Of String) From {"PayIndicator"}

    Public Overrides ReadOnly Property MessageID As String
        Get
            Return "PaymentIndicatorValidatorException.InvalidPaymentIndicator"
        End Get
    End Property

    Protected Overrides Function InternalValidate(objectToValidate As SupplierDTO) As Boolean

        ' The list is kept on the instance, so it is built on the first call and reused
        ' afterwards; this guard stops later calls from adding the same codes again.
        If Not FieldValues.Any Then
            FieldValues.Add("P")
            FieldValues.Add("H")
            FieldValues.Add(" ")
            FieldValues.Add("X")
        End If

        ' Checking for Y first keeps the Y and Z pair from being added again on each call while
        ' the DA0383 flag is set.
        If ProjectConfig.DA0383 AndAlso Not FieldValues.Contains("Y") Then
            FieldValues.Add("Y")
            FieldValues.Add("Z")
        End If

        ' A new record with no indicator gets a space, which is one of the allowed codes; an
        ' existing record whose indicator is Nothing is left unchanged.
        If objectToValidate.IsNew AndAlso objectToValidate.PayIndicator Is Nothing Then
            objectToValidate.PayIndicator = " "
        End If

        ' An empty string is treated as the blank code, so "" passes as " ".
        If objectToValidate.PayIndicator IsNot Nothing AndAlso objectToValidate.PayIndicator = "" Then
            objectToValidate.PayIndicator = " "
        End If

        FieldValueToValidate = objectToValidate.PayIndicator

        Return MyBase.InternalValidate(objectToValidate)
    End Function

    Public ReadOnly Property PropertiesValidated As List(Of String) Implements IMasterDTOValidator.PropertiesValidated
        Get
            Return _PropertiesValidated
        End Get
    End Property
End Class
