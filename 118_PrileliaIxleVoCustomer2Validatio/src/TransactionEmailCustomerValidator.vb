' Runs the inherited yes/no validation on the customer's TransactionEmail value, supplying the
' value, message key and property name.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.Account
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class TransactionEmailCustomerValidator
    Inherits MasterBaseYesNoValidator(Of CustomerDTO)

    Public Overrides ReadOnly Default Property GetCode(ByVal customer As CustomerDTO) As String
        Get
            ' TransactionEmail is read through the AccountBaseDTO view of the customer rather than
            ' directly from CustomerDTO, so it is the property as that type defines it.
            Return DirectCast(customer, AccountBaseDTO).TransactionEmail
        End Get
    End Property

    Public Overrides ReadOnly Property MessageID As String
        Get
            Return "TransactionEmailCustomerValidatorException.InvalidTransactionEmailCustomer"
        End Get
    End Property

    Public Overrides ReadOnly Property PropertiesValidated As List(Of String)
        Get
            Return New String() {"TransactionEmail"}.ToList()
        End Get
    End Property
End Class
