' Supplies the sales-order validator used for invoicing batches: the getter resolves an
' InvoiceValidator by name from InstancesManager on the first read and caches it, unless the
' setter has already supplied a validator.
Imports Prilelia.API.Common.Validation
Imports Prilelia.Sage200.Finance.Server.Validation.SOP
Imports Prilelia.Sage200.Server

Namespace Prilelia.Sage200.Invoicing.Server.Validation

    Public Class InvoicingBatchValidatorGroup
        Inherits SalesOrderBatchValidatorGroupBase

        Private _invoiceValidator As IDTOValidator

        Public Overrides Property SalesOrderValidator As IDTOValidator

            Get
                ' Assigning Nothing through the setter makes the next read resolve a validator
                ' again.
                If _invoiceValidator Is Nothing Then _invoiceValidator = InstancesManager.Resolve(Of InvoiceValidator)("InvoiceValidator")
                Return _invoiceValidator
            End Get

            Set(value As IDTOValidator)
                _invoiceValidator = value
            End Set
        End Property
    End Class
End Namespace
