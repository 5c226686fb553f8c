' Validates ShippingNoteRequired through the inherited yes/no check, with two special cases
' handled first. A new customer with no value is given "Y", written back onto the DTO. The value
' "H" bypasses the base check entirely and returns True.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.Account
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class ShippingNoteRequiredValidator
    Inherits MasterBaseYesNoValidator(Of CustomerDTO)

    Protected Overrides Function InternalValidate(ByVal objectToValidate As CustomerDTO) As Boolean
        Dim result = True
        If objectToValidate.IsNew AndAlso objectToValidate.ShippingNoteRequired Is Nothing Then
            objectToValidate.ShippingNoteRequired = "Y"
        End If

        ' For an existing customer, Nothing returns True without the base check, and so does "H".
        ' "Y", "N" or any other string, including "", goes to the base, where IgnoreBlankValue
        ' below is False.
        If objectToValidate.ShippingNoteRequired IsNot Nothing AndAlso objectToValidate.ShippingNoteRequired <> "H" Then
            result = MyBase.InternalValidate(objectToValidate)
        End If
        Return result
    End Function
    Public Overrides ReadOnly Default Property GetCode(ByVal customer As CustomerDTO) As String
        Get
            Return customer.ShippingNoteRequired
        End Get
    End Property

    Public Overrides ReadOnly Property MessageID As String
        Get
            Return "ShippingNoteRequiredValidatorException.InvalidShippingNoteRequired"
        End Get
    End Property
    Protected Overrides ReadOnly Property IgnoreBlankValue As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property PropertiesValidated As List(Of String)
        Get
            Return New String() {"ShippingNoteRequired"}.ToList()
        End Get
    End Property
End Class
