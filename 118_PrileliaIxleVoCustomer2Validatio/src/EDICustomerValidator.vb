' Supplies the EDICustomer field, its message key and its property name to the inherited yes/no
' validation for customers. No checking logic of its own is written here.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.Account
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class EDICustomerValidator
    Inherits MasterBaseYesNoValidator(Of CustomerDTO)

    Public Overrides ReadOnly Default Property GetCode(ByVal customer As CustomerDTO) As String
        Get
            Return customer.EDICustomer
        End Get
    End Property

    Public Overrides ReadOnly Property MessageID As String
        Get
            Return "EDICustomerValidatorException.InvalidEDICustomer"
        End Get
    End Property

    ''' <summary>
    ''' A new list is built on each read, so changes a caller makes to it are not seen by later
    ''' reads.
    ''' </summary>
    Public Overrides ReadOnly Property PropertiesValidated As List(Of String)
        Get
            Return New String() {"EDICustomer"}.ToList()
        End Get
    End Property
End Class
