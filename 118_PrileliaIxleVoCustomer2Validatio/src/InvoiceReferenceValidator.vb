' Warns when CustomerDAO does not report a customer's InvoiceCustomer reference as existing.
' MessageParameters is set to the reference first, so any message can show the rejected value.
' Empty, Nothing or whitespace references pass.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Data.SL
Imports Prilelia.IxleVo.Finance.Types.Data

Public Class InvoiceReferenceValidator
    Inherits MasterDTOWarningValidatorBase(Of CustomerDTO)

    Private _CustomerDAO As ICustomerDAO
    ''' <summary>
    ''' Single-entry list naming the property this warning attaches to. It is built once per
    ''' instance and returned as it is by PropertiesValidated.
    ''' </summary>
    Private _PropertiesValidated As List(Of String) = New String() {"InvoiceCustomer"}.ToList()

    Public Property CustomerDAO As ICustomerDAO
        Get
            Return _CustomerDAO
        End Get
        Set(value As ICustomerDAO)
            _CustomerDAO = value
        End Set
    End Property

    Protected Overrides Function InternalValidate(ByVal objectToValidate As CustomerDTO) As Boolean
        MessageParameters = New String() {objectToValidate.InvoiceCustomer}.ToList()
        If Not String.IsNullOrWhiteSpace(objectToValidate.InvoiceCustomer) AndAlso Not CustomerDAO.Exists(objectToValidate.InvoiceCustomer) Then
            AddMessage("InvoiceReferenceValidatorException.InvalidInvoiceReference")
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
