' Hooks the ProduceInvoices field into the inherited yes/no validation by giving it the field
' value, a message key and the property name. With no InternalValidate override, all checking is
' done by the base.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.Account
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class ProduceInvoiceValidator
    Inherits MasterBaseYesNoValidator(Of CustomerDTO)

    Public Overrides ReadOnly Default Property GetCode(ByVal customer As CustomerDTO) As String
        Get
            Return customer.ProduceInvoices
        End Get
    End Property

    Public Overrides ReadOnly Property MessageID As String
        Get
            Return "ProduceInvoiceValidatorException.InvalidProduceInvoice"
        End Get
    End Property

    ''' <summary>
    ''' A new list is returned on each read of this property.
    ''' </summary>
    Public Overrides ReadOnly Property PropertiesValidated As List(Of String)
        Get
            Return New String() {"ProduceInvoices"}.ToList()
        End Get
    End Property
End Class
